/*
 * Holds a named, typed serialized request object together with its text contents, a data group
 * number, an owner number and a timestamp. Each value is exposed as a plain get/set property with
 * no validation. Two static helpers convert the ObjectType enum to and from lowercase string
 * tokens for the five kinds other than Unspecified. Both helpers map input they do not recognise
 * to a neutral value instead of throwing.
 */
using System;

namespace LANBEFEN.Objects
{
	public class ObjectItem
	{
        /// <summary>
        /// enum defining the supported types of serialized request objects
        /// </summary>
        public enum ObjectType
        {
            /// <summary>
            /// Unspecified is the value a new instance holds, and the value typeFromString returns
            /// for text it does not recognise.
            /// </summary>
            Unspecified=0,
            Search=1,
            SeriesList=2,
            Graph=3,
            AdvancedSearch=4,
            DI3Search=5
        }
        private string m_name;
        private ObjectType m_type;
        private string m_contents;
        private UInt64 m_dataGroup;
        private DateTime m_timestamp;
        private UInt64 m_owner;

        /// <summary>
        /// This constructor should be always kept public so that other components that use this class (VisualBasic, OLEDB, in particular) can have access
        /// </summary>
        public ObjectItem()
        {
            default_initialization();

        }
        /// <summary>
        /// Sets every field except m_timestamp, which keeps DateTime's default value,
        /// DateTime.MinValue, until it is assigned.
        /// </summary>
        private void default_initialization()
        {
            m_name = null;
            m_type = ObjectType.Unspecified;
            m_contents = null;
            m_dataGroup = 0;
            m_owner = 0;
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

        public ObjectType type
        {
            get
            {
                return m_type;
            }
            set
            {
                m_type = value;
            }
        }

        public string contents
        {
            get
            {
                return m_contents;
            }
            set
            {
                m_contents = value;
            }
        }

        public UInt64 dataGroup
        {
            get
            {
                return m_dataGroup;
            }
            set
            {
                m_dataGroup = value;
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

        public UInt64 owner
        {
            get
            {
                return m_owner;
            }
            set
            {
                m_owner = value;
            }
        }

        #region  Helper functions for conversion between different encoding formats of the object type

        public static ObjectType typeFromString(string stype)
        {
            // Starts as Unspecified so that null, empty or unmatched text falls through to it;
            // matching is case-sensitive, so "Graph" is unmatched.
            ObjectType type = ObjectType.Unspecified;
            if (stype != null)
            {
                switch (stype)
                {     
                    // The token for Search is "categorysearch", not "search", so
                    // typeFromString("search") returns Unspecified.
                    case "categorysearch": type = ObjectType.Search; break;
                    case "advancedsearch":type=ObjectType.AdvancedSearch;break;
                    case "graph": type = ObjectType.Graph; break;
                    case "serieslist": type = ObjectType.SeriesList; break;
                    case "di3search": type = ObjectType.DI3Search; break;
                }
            }
            return type;
        }

        public static string stringFromType(ObjectType type)
        {
            // Unspecified, or any integer cast to ObjectType that is not a listed member, gives
            // the empty string. typeFromString maps "" back to Unspecified, so the two helpers
            // round-trip all six members.
            string stype = "";
            switch (type)
            {
                case ObjectType.Search: stype = "categorysearch"; break;
                case ObjectType.AdvancedSearch: stype = "advancedsearch";break;
                case ObjectType.Graph: stype = "graph"; break;
                case ObjectType.SeriesList: stype = "serieslist"; break;
                case ObjectType.DI3Search: stype = "di3search"; break;
            }
            return stype;
        }
        #endregion
    }
}
