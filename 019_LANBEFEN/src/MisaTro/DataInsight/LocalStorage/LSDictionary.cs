/*
 * Serializable record of a named, timestamped dictionary kept in local storage. It is keyed by a
 * DictionaryTypes value and holds its entries as a list of string lists.
 */
using System;
using System.Collections.Generic;

namespace MisaTro.DataInsight.LocalStorage
{
    [Serializable]
    public class LSDictionary
    {
        private DictionaryTypes m_id;
        private string m_name;
        private DateTime m_timestamp;

        private List<List<String>> m_entries;

        public DictionaryTypes id
        {
            get
            {
                return m_id;
            }
            set 
            {
                m_id = value;
            }
        }

        public string name
        {
            get 
            {
                return m_name;
            }
            set 
            {
                m_name = value;
            }
        }

        public DateTime timestamp
        {
            get 
            {
                return m_timestamp;
            }
            set
            {
                m_timestamp = value;
            }
        }

        public List<List<String>> entries
        {
            get
            {
                return m_entries;
            }
            set
            {
                m_entries = value;
            }
        }


        /// <summary>
        /// Neither constructor sets name, timestamp or entries, so they stay null,
        /// DateTime.MinValue and null until assigned. The parameterless constructor also leaves id
        /// at the enum's default value.
        /// </summary>
        public LSDictionary(DictionaryTypes id)
        {
            m_id = id;
        }

        public LSDictionary()
        {
        }
    }
}
