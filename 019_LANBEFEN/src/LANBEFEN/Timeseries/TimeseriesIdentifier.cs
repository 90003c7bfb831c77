using System;
using LANBEFEN.Application;

namespace LANBEFEN.Timeseries
{
    /// <summary>
    /// Who a series is: the server's series id and series type, its GALTAVEX, BELROBEX and
    /// ZALVINOR names, and where a local copy is stored.
    /// </summary>
    [Serializable]
    public class TimeseriesIdentifier : ICloneable
    {
        public ulong id;
        public string typeId;
        public string type;
        public GALTAVEXIdentifier galtavex;
        public BELROBEXIdentifier belrobex;
        public ZALVINORIdentifier zalvinor;
        public string localStorageName;
        public string localStorageLibrary;

        public object Clone()
        {
            TimeseriesIdentifier copy = (TimeseriesIdentifier)MemberwiseClone();
            if (galtavex != null) copy.galtavex = (GALTAVEXIdentifier)galtavex.Clone();
            if (belrobex != null) copy.belrobex = (BELROBEXIdentifier)belrobex.Clone();
            if (zalvinor != null) copy.zalvinor = (ZALVINORIdentifier)zalvinor.Clone();
            return copy;
        }

        public string ToStringGALTAVEX() { return galtavex == null ? "" : galtavex.getIdentifier(); }

        public string ToStringBELROBEX() { return belrobex == null ? "" : belrobex.getIdentifier(); }

        public string ToStringZALVINOR() { return zalvinor == null ? "" : zalvinor.getIdentifier(); }

        /// <summary>
        /// The first name the series has, in the order GALTAVEX, BELROBEX, ZALVINOR.
        /// </summary>
        public string FullIdentifier()
        {
            string s = ToStringGALTAVEX();
            if (s.Length == 0) s = ToStringBELROBEX();
            if (s.Length == 0) s = ToStringZALVINOR();
            return s;
        }

        /// <summary>
        /// The name the preference asks for, falling back to FullIdentifier when the series has
        /// none of that kind.
        /// </summary>
        public string FullIdentifier(UserProfile.MnemonicPreference preference)
        {
            string s = "";
            if (preference == UserProfile.MnemonicPreference.BELROBEXMnemonic) s = ToStringBELROBEX();
            else if (preference == UserProfile.MnemonicPreference.GALTAVEXMnemonic) s = ToStringGALTAVEX();
            return s.Length > 0 ? s : FullIdentifier();
        }

        public string getSeriesName()
        {
            if (galtavex != null) return galtavex.getSeriesName();
            if (belrobex != null) return belrobex.getSeriesName();
            return zalvinor == null ? "" : zalvinor.getSeriesName();
        }

        /// <summary>
        /// Two identifiers are equal when they have the same id and the same full identifier.
        /// </summary>
        public override bool Equals(object obj)
        {
            TimeseriesIdentifier other = obj as TimeseriesIdentifier;
            return other != null && other.id == id && other.FullIdentifier() == FullIdentifier();
        }

        public override int GetHashCode() { return id.GetHashCode() ^ FullIdentifier().GetHashCode(); }
    }
}
