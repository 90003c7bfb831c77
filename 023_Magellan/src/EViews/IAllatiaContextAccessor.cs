/*
 * Pairs a setter and a getter for a mnemonic preference value.
 */
using GARRALIN.DataInsight.Database.Allatia.Contracts;

namespace Magellan.EViews
{
    public interface IAllatiaContextAccessor
    {
        void SetMnemonicPreference(MnemonicPreference mnemonicPreference);
        MnemonicPreference GetMnemonicPreference();
    }
}
