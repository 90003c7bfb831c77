/*
 * Holds a classification's name and numeric type, starting with an empty name and type 0; the
 * public fields and the properties read and write the same values.
 */
namespace LANBEFEN.Persistence.Navigation
{
    using System;

    [Serializable]
    public class ClassificationType
    {
        public string m_name;
        /// <summary>
        /// Unsigned 64-bit, so the type value can never be negative.
        /// </summary>
        public ulong m_type;

        private void default_initialization()
        {
            this.m_type = 0L;
            this.m_name = "";
        }

        public ClassificationType()
        {
            this.default_initialization();
        }

        public string name
        {
            get
            {
                return this.m_name;
            }
            set
            {
                this.m_name = value;
            }
        }

        public ulong type
        {
            get
            {
                return this.m_type;
            }
            set
            {
                this.m_type = value;
            }
        }
    }
}
