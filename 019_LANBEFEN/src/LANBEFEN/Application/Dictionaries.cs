/*
 * Keeps Dictionary objects in a Hashtable keyed by name, created on the first add. XML
 * serialization skips the table and uses xmlDictionaries instead, which turns the values into an
 * array and rebuilds the table from each item's Name. Count and lookup treat a collection that was
 * never filled as empty.
 */
using System;
using System.Collections;
using System.Xml;

namespace LANBEFEN.Application
{
	[ Serializable() ]
	[ System.Xml.Serialization.XmlInclude( typeof( Dictionary ) ) ]
	public class Dictionaries
	{
		private Hashtable m_Dictionaries;

		private void default_initialization()
		{
			m_Dictionaries = null;
		}

		public Dictionaries()
		{
            default_initialization();
		}

		#region xml

		[ System.Xml.Serialization.XmlIgnore() ]
        public Hashtable dictionaries
        {
            get { return m_Dictionaries; }
            set { m_Dictionaries = value;}
        }

		public Dictionary [] xmlDictionaries
		{
			get
			{
				if (m_Dictionaries == null)
				{
					return new Dictionary[0];
				}
				Dictionary [] array = new Dictionary[m_Dictionaries.Count];
				m_Dictionaries.Values.CopyTo(array,0);
				return array;
			}
			set
			{
				// Replaces any existing table. A null entry or a repeated Name makes this throw.
				this.m_Dictionaries = new Hashtable();
				for (int i=0;i<value.Length; i++)
				{
					Dictionary d = (Dictionary)value[i];
					this.m_Dictionaries.Add(d.Name, d);
				}
			}
		}
		#endregion

		public int count()
		{
			int iSize = 0;
			if (dictionaries != null)
			{
				iSize = dictionaries.Count;
			}
			return iSize;
		}

		public void add(string name, Dictionary dictionary)
		{
			if ( dictionaries == null)
			{
				dictionaries = new Hashtable();
			}
			// The given key overwrites the dictionary's Name, so an XML round trip restores the
			// same keys. Adding a name that already exists throws.
			dictionary.Name = name;
			dictionaries.Add(name, dictionary);
		}

		public Dictionary getDictionary(string name)
		{
			Dictionary tmp = null;

			// An unknown name returns null instead of throwing.
			if (this.count() > 0)
			{
				if ( dictionaries.Contains(name) == true)
				{
					tmp = (Dictionary)dictionaries[name];
				}
			}
			return tmp;
		}

		public IEnumerator GetEnumerator()
		{
			// Returns null if nothing was ever added. Otherwise it yields DictionaryEntry pairs of
			// name and Dictionary.
			IEnumerator tmp = null;
			if ( dictionaries != null)
			{
				tmp = dictionaries.GetEnumerator();
			}
			return tmp;
		}
	}
}
