namespace GARRALIN.DataInsight.Database.Allatia.Contracts
{
    /// <summary>
    /// Selects which series code is preferred when both exist.
    /// </summary>
    public enum MnemonicPreference
    {
        GaltavexMnemonic,
        BelrobexMnemonic,
        GALTAVEX,
        BELROBEX,
        Auto,
        Mnemonic,
        Frequency
    }
}
