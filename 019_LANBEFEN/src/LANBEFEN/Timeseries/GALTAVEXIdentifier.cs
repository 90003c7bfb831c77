/*
 * Identifies a series by bank name, bank id, mnemonic and a Frequency. Matching another
 * GALTAVEXIdentifier compares all four fields. Matching the two other identifier kinds compares
 * getIdentifier strings, and here getIdentifier appends the frequency abbreviation to a mnemonic
 * that has no dot. Both private __compare helpers treat a null on either side as a mismatch.
 */
namespace LANBEFEN.Timeseries
{
    using System;
    using LANBEFEN.BaseClasses;
    using LANBEFEN.Timeseries.Utility;

    [Serializable]
    public class GALTAVEXIdentifier : ICloneable
    {
        private string m_bankId;
        private string m_bankName;
        private Frequency m_frequency;
        private string m_mnemonic;

        private void default_initialization()
        {
            this.m_bankName = null;
            this.m_bankId = null;
            this.m_mnemonic = null;
            this.m_frequency = null;
        }

        /// <summary>
        /// A null or empty string on either side gives false; otherwise the strings are compared
        /// after ToLower, so "gdp" matches "GDP".
        /// </summary>
        private bool __compare(string s1, string s2)
        {
            if ((s1 == null) && (s2 == null))
            {
                return false;
            }
            if ((s1 == null) && (s2 != null))
            {
                return false;
            }
            if ((s1 != null) && (s2 == null))
            {
                return false;
            }
            if ((s1.Length == 0) || (s2.Length == 0))
            {
                return false;
            }
            if (s1.ToLower().Equals(s2.ToLower()))
            {
                return true;
            }
            return false;
        }

        /// <summary>
        /// Frequencies match on code alone, and two null frequencies do not match.
        /// </summary>
        private bool __compare(Frequency f1, Frequency f2)
        {
            if ((f1 == null) && (f2 == null))
            {
                return false;
            }
            if ((f1 == null) && (f2 != null))
            {
                return false;
            }
            if ((f1 != null) && (f2 == null))
            {
                return false;
            }
            if (f1.code == f2.code)
            {
                return true;
            }
            return false;
        }

        public GALTAVEXIdentifier()
        {
            this.default_initialization();
        }

        public GALTAVEXIdentifier(string bankName, string bankId, string mnemonic, Frequency frequency)
        {
            this.default_initialization();
            this.bankName = bankName;
            this.bankId = bankId;
            this.mnemonic = mnemonic;
            this.frequency = frequency;
        }

        /// <summary>
        /// Leaves bankId null. Because __compare never matches null, IsSameAs against another
        /// GALTAVEXIdentifier returns false for an identifier built this way.
        /// </summary>
        public GALTAVEXIdentifier(string bankName, string mnemonic, Frequency frequency)
        {
            this.default_initialization();
            this.bankName = bankName;
            this.mnemonic = mnemonic;
            this.frequency = frequency;
        }

        /// <summary>
        /// Builds the clone through the four-argument constructor, so bankId carries over; it
        /// passes frequency.copy() rather than the original reference, and passes the strings as
        /// they are.
        /// </summary>
        public object Clone()
        {
            Frequency frequency = null;
            if (this.frequency != null)
            {
                frequency = this.frequency.copy();
            }
            return new GALTAVEXIdentifier(this.bankName, this.bankId, this.mnemonic, frequency);
        }

        /// <summary>
        /// With mnemonic "GDP" and a frequency whose abbreviation() returns "Q", this gives
        /// "GDP.Q". A mnemonic that already contains a dot, or a null frequency, returns the
        /// mnemonic alone, and a null mnemonic gives "".
        /// </summary>
        public string getIdentifier()
        {
            string str = "";
            if (this.mnemonic != null)
            {
                str = this.mnemonic;
                int index = str.LastIndexOf('.');
                if ((index < 0) && (this.frequency != null))
                {
                    str = str + '.' + this.frequency.abbreviation();
                }
            }
            return str;
        }

        /// <summary>
        /// Cuts the mnemonic at its last dot, so "GDP.Q" gives "GDP"; null gives "".
        /// </summary>
        public string getSeriesName()
        {
            string str = "";
            str = this.mnemonic;
            if (str == null)
            {
                str = "";
            }
            if (str.Length > 0)
            {
                int length = str.LastIndexOf(".");
                if (length >= 0)
                {
                    str = str.Substring(0, length);
                }
            }
            return str;
        }

        /// <summary>
        /// All four fields must be set on both sides and equal, the strings ignoring case and the
        /// frequencies by code; any null or empty field on either side makes the result false.
        /// </summary>
        public bool IsSameAs(GALTAVEXIdentifier other)
        {
            bool flag = false;
            if ((((other != null) && this.__compare(this.bankId, other.bankId)) && (this.__compare(this.bankName, other.bankName) && this.__compare(this.mnemonic, other.mnemonic))) && this.__compare(this.frequency, other.frequency))
            {
                flag = true;
            }
            return flag;
        }

        /// <summary>
        /// Only the identifier strings are compared, so bank name and bank id play no part here.
        /// </summary>
        public bool IsSameAs(ZALVINORIdentifier other)
        {
            bool flag = false;
            if (other != null)
            {
                string identifier = other.getIdentifier();
                string str2 = this.getIdentifier();
                if (this.__compare(identifier, str2))
                {
                    flag = true;
                }
            }
            return flag;
        }

        /// <summary>
        /// Same string comparison as above: a BELROBEXIdentifier "GDP.Q" matches when this
        /// getIdentifier also gives "GDP.Q", in any case.
        /// </summary>
        public bool IsSameAs(BELROBEXIdentifier other)
        {
            bool flag = false;
            if (other != null)
            {
                string identifier = other.getIdentifier();
                string str2 = this.getIdentifier();
                if (this.__compare(identifier, str2))
                {
                    flag = true;
                }
            }
            return flag;
        }

        public string bankId
        {
            get
            {
                return this.m_bankId;
            }
            set
            {
                this.m_bankId = value;
            }
        }

        public string bankName
        {
            get
            {
                return this.m_bankName;
            }
            set
            {
                this.m_bankName = value;
            }
        }

        public Frequency frequency
        {
            get
            {
                return this.m_frequency;
            }
            set
            {
                this.m_frequency = value;
            }
        }

        public string mnemonic
        {
            get
            {
                return this.m_mnemonic;
            }
            set
            {
                this.m_mnemonic = value;
            }
        }
    }
}
