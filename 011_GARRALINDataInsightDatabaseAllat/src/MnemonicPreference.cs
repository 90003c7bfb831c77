namespace GARRALIN.DataInsight.Database.Allatia.Contracts
{
    /// <summary>
    /// Selects which series code is preferred when both exist.
    /// </summary>
    public enum MnemonicPreference
    {
        GaltavexMnemonic,
        BelrobexMnemonic,
        // Other names the callers use for the same two preferences.
        GALTAVEX = GaltavexMnemonic,
        BELROBEX = BelrobexMnemonic,
        Auto = GaltavexMnemonic,
        Mnemonic = GaltavexMnemonic,
        Frequency = GaltavexMnemonic
    }
}
