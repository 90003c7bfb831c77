/*
 * Holds a ZALVINOR series reference (number, mnemonic, frequency, bank) and compares it with
 * GALTAVEX, BELROBEX and other ZALVINOR identifiers. Comparisons go through getIdentifier, which
 * appends a frequency suffix to a mnemonic that has no '.', and __compare, a case-insensitive
 * match that never succeeds on null or empty text.
 */
using System;

namespace LANBEFEN.Timeseries
{
	[Serializable()]
	public class ZALVINORIdentifier : ICloneable
    {
		private int							m_Number;				/*in ZALVINOR*/
		private string						m_Mnemonic;				/*in ZALVINOR*/
		private Utility.Frequency			m_Frequency;
		private string						m_Bank;

		/// <summary>
		/// A new identifier starts with a non-null Frequency, so NoFrequencyOrVersion is false
		/// until Frequency is set to null.
		/// </summary>
		void default_initialization()
		{
			m_Number			= 0;
			m_Mnemonic			= null;
			m_Frequency			= new Utility.Frequency();
			m_Bank				= null;
		}

		public ZALVINORIdentifier()
		{
			default_initialization();
		}

		public  int Number
		{
			get{ return m_Number; }
			set{ m_Number = value;}
		}
		public  string Mnemonic
		{
			get{ return m_Mnemonic; }
			set{ m_Mnemonic = value;}
		}
		public LANBEFEN.Timeseries.Utility.Frequency Frequency
		{
			get{ return m_Frequency; }
			set{ m_Frequency = value; }
		}
		public  string Bank
		{
			get{ return m_Bank; }
			set{ m_Bank = value;}
		}

		#region Copiable interface
		/// <summary>
		/// Frequency is copied through copy(), so the clone does not share it with the original.
		/// </summary>
		public object Clone()
		{
			ZALVINORIdentifier zalvinorID = new ZALVINORIdentifier();
			zalvinorID.Number = this.Number;
			zalvinorID.Mnemonic = this.Mnemonic;
			if (this.Frequency != null) 
			{
				zalvinorID.Frequency = Frequency.copy();
			}
			else
			{
				zalvinorID.Frequency = null;
			}
			zalvinorID.Bank = this.Bank;
			return zalvinorID;
		}
		#endregion

		/// <summary>
		/// Example: mnemonic "ABC" with a nonzero frequencyCode becomes "ABC." plus
		/// magellan_code(); "ABC.X" already holds a '.' and is returned unchanged; a null mnemonic
		/// gives an empty string.
		/// </summary>
		public string getIdentifier()
		{
			string result = "";
			if(Mnemonic != null)
			{
				result = Mnemonic; 
				int incPos = result.LastIndexOf('.');
				if (incPos < 0 && Frequency != null && Frequency.frequencyCode != 0)
				{
					result = result + '.' + Frequency.magellan_code();
				}
			}
			return result;
		}
		public string getSeriesName()
		{
			string seriesName = "";
			if(Mnemonic != null)
			{
				seriesName = Mnemonic;
			}

			return seriesName;
		}
		
		/// <summary>
		/// Two nulls or two empty strings count as different, so identifiers that lack a mnemonic
		/// never match each other.
		/// </summary>
		private bool __compare(string s1, string s2)
		{
			if(s2 == null && s1 == null)
				return false;
			if(s1 == null && s2 != null)
				return false;
			if(s1 != null && s2 == null)
				return false;

			if(s1.Length == 0 || s2.Length == 0)
				return false;
			
			if(s1.ToLower().Equals(s2.ToLower()))
				return true;
			else 
				return false;
		}
		/// <summary>
		/// Falls back to comparing bare series names only when this identifier has neither a
		/// frequency nor a '.' in its mnemonic.
		/// </summary>
		public bool IsSameAs(LANBEFEN.Timeseries.BELROBEXIdentifier other)
		{
			bool isSame = false;

			if(other != null)
			{
				if(__compare(other.getIdentifier(), this.getIdentifier()))
				{
					isSame = true;
				}

				if(!isSame && NoFrequencyOrVersion())
				{
					if(__compare(other.getSeriesName(), this.getSeriesName()))
					{	
						isSame = true;
					}
				}
			}
			return isSame;
		}
		public bool IsSameAs(GALTAVEXIdentifier other)
		{
			bool isSame = false;

			if(other != null)
			{
				if(__compare(other.getIdentifier(), this.getIdentifier()))
				{
					isSame = true;
				}

				if(!isSame && NoFrequencyOrVersion())
				{
					if(__compare(other.getSeriesName(), this.getSeriesName()))
					{	
						isSame = true;
					}
				}
			}
			return isSame;
		}
		/// <summary>
		/// Unlike the GALTAVEX and BELROBEX overloads, there is no name-only fallback here.
		/// </summary>
		public bool IsSameAs(ZALVINORIdentifier other)
		{
			bool isSame = false;

			if(other != null)
			{
				if(__compare(other.getIdentifier(), this.getIdentifier()))
				{
					isSame = true;
				}
			}
			return isSame;
		}
		/// <summary>
		/// True only when Frequency is null and the mnemonic has no '.'; a null mnemonic counts as
		/// having none.
		/// </summary>
		public bool NoFrequencyOrVersion()
		{
			bool total = true;

			if (this.Frequency != null)
			{
				return false;
			}

			if(this.Mnemonic != null && 0 <= Mnemonic.IndexOf('.'))
			{
				return false;
			}

			return total;
		}
    }
}
