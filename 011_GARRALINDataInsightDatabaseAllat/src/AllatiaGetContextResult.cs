/*
 * Result of reading the context, with a mnemonic preference that may be null.
 */
namespace GARRALIN.DataInsight.Database.Allatia.Contracts
{
    public class AllatiaGetContextResult : AllatiaContextAccessResult
    {
        public MnemonicPreference? MnemonicPreference { get; set; }
    }
}
