/*
 * Contract for writing and reading the mnemonic preference. Each call returns
 * ExceptionInformation, which the service treats as an error when it is non-null, and the read's
 * out value may be null.
 */
using GARRALIN.DataInsight.Database.Allatia.Contracts;
using GARRALIN.DataInsight.Database.Allatia.Magellan;

namespace GARRALIN.DataInsight.Database.Allatia
{
    public interface IMagellanContextAccessor
    {
        ExceptionInformation SetMnemonicPreference(GARRALIN.DataInsight.Database.Allatia.Contracts.MnemonicPreference mnemonicPreference);
        ExceptionInformation GetMnemonicPreference(out GARRALIN.DataInsight.Database.Allatia.Contracts.MnemonicPreference? mnemonicPreference);
    }
}
