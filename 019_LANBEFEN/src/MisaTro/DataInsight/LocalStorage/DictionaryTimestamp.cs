/*
 * Pairs an int id with a DateTime; with no constructor of its own, a new instance holds id 0 and
 * DateTime.MinValue until the properties are set.
 */
namespace MisaTro.DataInsight.LocalStorage
{
    using System;

    [Serializable]
    public class DictionaryTimestamp
    {
        private int m_id;
        private DateTime m_timestamp;

        public int id
        {
            get
            {
                return this.m_id;
            }
            set
            {
                this.m_id = value;
            }
        }

        public DateTime timestamp
        {
            get
            {
                return this.m_timestamp;
            }
            set
            {
                this.m_timestamp = value;
            }
        }
    }
}
