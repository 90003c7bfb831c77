/*
 * Holds one country record as five plain string properties. Clone copies the record, and CompareTo
 * orders records by name, against either another Country or a bare string.
 */
using System;

namespace LANBEFEN.Persistence.Navigation
{
	/// <summary>
	/// Simple wrapper on COUN table
	/// </summary>
    [Serializable]
	public class Country : ICloneable, IComparable
	{
        private string    m_name;
        private string    m_id; // COUN
        private string    m_url;
        private string    m_GIR_Flag; // GIR
        private string    m_DS2KCode; 
        
        /// <summary>
        /// Resets all five fields to null; both constructors call it first, so any field they do
        /// not assign stays null.
        /// </summary>
        private void default_initialization()
        {
            m_name = null;;
            m_id = null;;
            m_url = null;;
            m_GIR_Flag = null;
            m_DS2KCode = null;
        }

        public Country()
        {
            default_initialization();
        }

        /// <summary>
        /// DS2KCode is not a parameter here and stays null until it is set through its property.
        /// </summary>
        public Country(string name, string id, string url, string gir)
        {
            default_initialization();
            this.name = name;
            this.id = id;
            this.url = url;
            GIRFlag = gir;
       }
        
        public string name 
        {
            get { return m_name; }
            set { m_name = value; }
        }

        public string id 
        {
            get { return m_id; }
            set { m_id = value; }
        }

        public string url 
        {
            get { return m_url; }
            set { m_url = value; }
        }

        public string GIRFlag
        {
            get { return m_GIR_Flag; }
            set { m_GIR_Flag = value; }
        }

        public string DS2KCode
        {
            get { return m_DS2KCode; }
            set { m_DS2KCode = value;}
        }

		/// <summary>
		/// so we can clone() this.
		/// </summary>
		/// <returns></returns>
        public object Clone()
        {
            // The constructor copies four fields and the next line adds DS2KCode, so the copy has
            // all five. Strings are immutable, so sharing them with the original is harmless.
            Country outObj = new Country(name,id,url, GIRFlag);
            outObj.DS2KCode = DS2KCode;
            return outObj;
        }

        /// <summary>
        /// try to cast to a country
		/// then try to cast to a string.
		///  ... and return comparison delta.
        /// </summary>
        public int CompareTo(object obj)
        {
            // Orders by name only. A Country gives its m_name, and a string is used as is. Any
            // other object, or null, leaves otherStr null. String.Compare ranks null below every
            // string, so this instance then compares greater, or equal if its own name is null.
            String otherStr = null;
            if (obj is Country)
            {
                Country otherCountry = (Country)obj;
                otherStr = otherCountry.m_name;
            }
            else if (obj is String)
            {
                otherStr = (String)obj;
            }

			return String.Compare(m_name, otherStr);
			
        }
       


    }
}
