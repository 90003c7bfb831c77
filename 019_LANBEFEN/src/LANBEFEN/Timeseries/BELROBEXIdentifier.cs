/*
 * Identifies a series by a mnemonic and a version. The one-string constructor splits them at the
 * first dot, and getIdentifier joins them again with a dot. IsSameAs accepts three identifier
 * kinds and in every case compares the two getIdentifier strings, ignoring case.
 */
namespace LANBEFEN.Timeseries
{
    using System;
    using LANBEFEN.BaseClasses;

    [Serializable]
    public class BELROBEXIdentifier : ICloneable
    {
        private string m_mnemonic;
        private string m_version;

        private void default_initialization()
        {
            this.m_mnemonic = null;
            this.m_version = null;
        }

        /// <summary>
        /// A null or empty string on either side gives false, so two empty identifiers never count
        /// as the same; otherwise the strings are compared after ToLower.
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

        public BELROBEXIdentifier()
        {
            this.default_initialization();
        }

        /// <summary>
        /// Splits at the first dot: "ABC.Q" gives mnemonic "ABC" and version "Q", "A.B.C" gives "A"
        /// and "B.C", and no dot gives version "". A null argument leaves both null.
        /// </summary>
        public BELROBEXIdentifier(string mnemonic)
        {
            this.default_initialization();
            if (mnemonic != null)
            {
                int index = mnemonic.IndexOf('.');
                if (index >= 0)
                {
                    this.mnemonic = mnemonic.Substring(0, index);
                    this.version = mnemonic.Substring(index + 1);
                }
                else
                {
                    this.mnemonic = mnemonic;
                    this.version = "";
                }
            }
        }

        /// <summary>
        /// Stores both parts as given, without splitting.
        /// </summary>
        public BELROBEXIdentifier(string mnemonic_base, string version)
        {
            this.default_initialization();
            this.mnemonic = mnemonic_base;
            this.version = version;
        }

        public object Clone()
        {
            BELROBEXIdentifier identifier = new BELROBEXIdentifier();
            identifier.mnemonic = this.mnemonic;
            identifier.version = this.version;
            return identifier;
        }

        /// <summary>
        /// Appends "." and the version unless the mnemonic already contains a dot or the version is
        /// null. "ABC" with "Q" gives "ABC.Q", an empty version gives "ABC.", and a null mnemonic
        /// with "Q" gives ".Q".
        /// </summary>
        public string getIdentifier()
        {
            string str = "";
            if (this.mnemonic != null)
            {
                str = str + this.mnemonic;
            }
            int index = str.LastIndexOf('.');
            if ((index < 0) && (this.version != null))
            {
                str = str + "." + this.version;
            }
            return str;
        }

        /// <summary>
        /// Unlike getIdentifier, returns "" unless both parts are non-empty, and joins them even
        /// when the mnemonic already contains a dot.
        /// </summary>
        public string getMnemonic()
        {
            string str = "";
            if (((this.mnemonic != null) && (this.version != null)) && ((this.mnemonic.Length > 0) && (this.version.Length > 0)))
            {
                str = str + this.mnemonic;
                str = str + '.';
                str = str + this.version;
            }
            return str;
        }

        /// <summary>
        /// Cuts the mnemonic at its last dot, so "A.B.C" gives "A.B"; a mnemonic with no dot is
        /// returned whole, and null comes back as "".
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
        /// Compares against the other type's getIdentifier string, so the result depends on how
        /// that type builds its string.
        /// </summary>
        public bool IsSameAs(GALTAVEXIdentifier other)
        {
            bool flag = false;
            if ((other != null) && this.__compare(other.getIdentifier(), this.getIdentifier()))
            {
                flag = true;
            }
            return flag;
        }

        public bool IsSameAs(ZALVINORIdentifier other)
        {
            bool flag = false;
            if ((other != null) && this.__compare(other.getIdentifier(), this.getIdentifier()))
            {
                flag = true;
            }
            return flag;
        }

        public bool IsSameAs(BELROBEXIdentifier other)
        {
            bool flag = false;
            if ((other != null) && this.__compare(other.getIdentifier(), this.getIdentifier()))
            {
                flag = true;
            }
            return flag;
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

        public string version
        {
            get
            {
                return this.m_version;
            }
            set
            {
                this.m_version = value;
            }
        }
    }
}
