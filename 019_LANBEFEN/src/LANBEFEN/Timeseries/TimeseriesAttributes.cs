/*
 * Holds descriptive metadata for one time series as mostly public fields, with a few wrapped in
 * plain properties: date span, frequency, scale, unit, base period, bond and issue data, bank,
 * table-set and data-group lists, and a map of SI attributes. The constructor runs
 * default_initialization, so a new instance starts with zeros, false flags, DateTime.MinValue
 * dates, empty strings or null references. basePeriod turns the base-period fields into display
 * text. For a date range it uses _CalcBasePeriodDateAndFreq to pick a display frequency and
 * _Date2String4BasePeriod to format each end. Clone copies shallowly, except that the update
 * timestamp and navigation attributes are replaced with copies of their own.
 */
using System;
using LANBEFEN.Timeseries.Utility;

namespace LANBEFEN.Timeseries
{
	/// <summary>
	/// This class stores the series properties like: base period, scale, frequency
	/// </summary>
	[Serializable]
	public class TimeseriesAttributes : System.ICloneable
	{
        private Utility.Timestamp m_updateDate;
        private NavigationAttributes m_navAttributes;
        public System.DateTime startDate;
        public System.DateTime endDate;
        public int frequency;
        public int conversionMethod;
        public int scale;
        public int status;
        public int seriesType;
        public int unit;
        public int GALTAVEXDistribution;
        public bool basePeriodSet;
        public System.DateTime basePeriodBegin;
        public System.DateTime basePeriodEnd;
        public double basePeriodValue;
        public long basePeriodOption;
        public int compilation;
        public System.DateTime issueDate;
        public bool issueDateNA;
        public System.DateTime maturity;
        public bool maturityNA;
        public int seasonalAdjustment;
        public bool underRevisonFlag;
        public System.DateTime underRevisonDate;
        public int dataClassification;
        private string m_belrobexBanks;
        private string[] m_bankIds;
        private string m_tablesets;
        public bool keyIndicator;
        public int nominal_or_realId;
        public int girId;
        private UInt64[] m_dataGroups;
        public DataSources dataSource;
        /// <summary>
        /// SI attributes are reachable two ways: as a Hashtable through SIAttributes, and as an
        /// Entry array through SIAttributesForXmlSerialization. Both read and write this one field.
        /// </summary>
        private System.Collections.Hashtable m_SIAttributes;

        public string bondCoupon = "";
        public string ISIN = "";
        public System.DateTime HistoricalEdge = System.DateTime.MinValue;
        public System.DateTime CalculationDate = System.DateTime.MinValue;

		/// <summary>
		/// The field initializers above run before this body, and default_initialization then sets
		/// those same fields again, so a changed default must be changed in both places.
		/// </summary>
		public TimeseriesAttributes()
		{
            default_initialization();
		}

        private void default_initialization()
        {
            m_updateDate  = new Utility.Timestamp();
            m_navAttributes = new NavigationAttributes();
            m_SIAttributes = new System.Collections.Hashtable();
            
            m_belrobexBanks = null;
            m_bankIds = null;
            m_tablesets = null;
            m_SIAttributes = null;
            
            startDate = System.DateTime.MinValue;
            endDate   = System.DateTime.MinValue;
            frequency = 0;
            conversionMethod = 0; 
            scale = 0;            
            status = 0;           
            seriesType = 0;
            unit = 0;
            GALTAVEXDistribution = 0;

            basePeriodSet = false;
            basePeriodBegin = System.DateTime.MinValue;
            basePeriodEnd = System.DateTime.MinValue;
            basePeriodValue = 0 ;
            
            compilation = 0;                   
            issueDate = System.DateTime.MinValue;          
            // Issue date and maturity start at MinValue with their NA flags true; the flag, not
            // the date, marks whether a value is present.
            issueDateNA = true;
            maturity = System.DateTime.MinValue;
            maturityNA = true;
            seasonalAdjustment = 0;
            underRevisonFlag = false;
            underRevisonDate = System.DateTime.MinValue;
            bondCoupon = "";
            ISIN = ""; 
            dataClassification = 0;
            keyIndicator = false;
            nominal_or_realId = 0;
            girId = 0;

            m_dataGroups = null;

            dataSource = DataSources.Unspecified;
            
            HistoricalEdge = System.DateTime.MinValue;
            CalculationDate = System.DateTime.MinValue;
        }
		
        /// <summary>
        /// SI stored Attributes for XmlSerialization
        /// </summary>
        public DI.Classes.Entry[] SIAttributesForXmlSerialization // to save
        {
            set
            {
                // On deserialization the table is rebuilt from the entry array, replacing any
                // previous map rather than merging into it.
                m_SIAttributes = DI.Classes.Serializable.ArrayToHashtable(value);
            }
            get
            {
                // The XML serializer writes SI attributes only through this getter, because
                // SIAttributes is marked XmlIgnore.
                return DI.Classes.Serializable.HashtableToArray(m_SIAttributes);
            }
        }

        /// <summary>
        /// SI stored Attributes
        /// </summary>
        [System.Xml.Serialization.XmlIgnore]
        public System.Collections.Hashtable SIAttributes // to read from file
        {
            set
            {
                // Stores the caller's table itself, so later changes the caller makes to it also
                // show up here and in the serialized array.
                m_SIAttributes = value;
            }
            get
            {
                return m_SIAttributes;
            }
        }

        /// <summary>
		/// Momdification data
		/// </summary>
        public Utility.Timestamp updateDate
		{
            get { return m_updateDate;}
            set { m_updateDate = value;}
		}

        /// <summary>
		/// Navigation style atributes
		/// </summary>
        public NavigationAttributes navigation
        {
            get { return m_navAttributes; }
            set { m_navAttributes = value; }
        }
        public string belrobexBanks
        {
            get { return m_belrobexBanks; }
            set { m_belrobexBanks = value; }
        }
        public string tablesets
        {
            get { return m_tablesets; }
            set { m_tablesets = value; }
        }
        public string[] bankIds
        {
            get { return m_bankIds; }
            set { m_bankIds = value; }
        }
        public UInt64[] dataGroups
        {
            get { return m_dataGroups; }
            set { m_dataGroups = value; }
        }

        #region secondary
        // Calculated Attributes
        
		/// <summary> 
		/// The series historical frequency
        /// </summary>
        public Utility.Frequency.FrequencyCode frequencyCode
        {
            // Casts the stored integer without a range check, so a number with no matching
            // FrequencyCode member comes back as an unnamed enum value.
            get { return (Utility.Frequency.FrequencyCode)frequency; }
        }

        /// <summary>
        /// Returns an empty string when no base period is set. Otherwise it returns a label for the
        /// option, then " = ", then the value with two decimals. For example, LAST_PERIOD with
        /// basePeriodValue 100 gives "Last period = 100.00".
        /// </summary>
        public string basePeriod()
        {
            string BasePeriodString = "";

            if (!(basePeriodSet)) return BasePeriodString;
            
			// An option that matches no case leaves the label empty, so the result is just " = "
			// plus the value.
			switch (basePeriodOption)
			{
				case (long)BasePeriodOptions.LAST_PERIOD:
				{
                    BasePeriodString = "Last period";
                    break;
				}
				case (long)BasePeriodOptions.YEAR:
				{
                    BasePeriodString = "Previous year";
                    break;
				}
				case (long)BasePeriodOptions.CORR_YEAR:
				{
                    BasePeriodString = "Corresponding Period of Previous year";
                    break;
				}
				case (long)BasePeriodOptions.RANGE:
				{
                     // DAILY is the fallback: it stays in effect if no frequency in the helper's
                     // list accepts both ends of the range.
                     Frequency.FrequencyCode basePeriodFreq = Frequency.FrequencyCode.DAILY;
                    DateTime basic_start = basePeriodBegin;
                    DateTime basic_end = basePeriodEnd;
                    // Both ends are passed by ref. The helper moves basic_end one day past
                    // basePeriodEnd, making it an exclusive bound, and may replace basePeriodFreq.
                    _CalcBasePeriodDateAndFreq(ref basePeriodFreq, ref basic_start, ref basic_end);

                    int numPeriodsInRange = Frequency.GetDateDifference(basic_end, basic_start, basePeriodFreq);

                    BasePeriodString = _Date2String4BasePeriod(basePeriodFreq, basic_start);
                    // A range of one period at the chosen frequency prints only its start. Longer
                    // ranges add "-" and the last period, found by stepping the exclusive end back
                    // one period.
                    if (numPeriodsInRange > 1)
                    { 
                       basic_end = Frequency.GetPrevDate(basic_end, basePeriodFreq);
                       BasePeriodString += '-';
                       BasePeriodString +=  _Date2String4BasePeriod(basePeriodFreq, basic_end);

                    }
                    break;
				}
			}

            BasePeriodString +=" = ";
            BasePeriodString += basePeriodValue.ToString("0.00");
        	return BasePeriodString;
        }


        /// <summary>
        /// Tries ANNUAL, QUARTERLY, MONTHLY and DAILY in that order and keeps the first one for
        /// which Frequency.IsDateValid accepts both date1 and the day after date2. The coarsest
        /// fitting frequency therefore wins.
        /// </summary>
        private void _CalcBasePeriodDateAndFreq(ref Frequency.FrequencyCode freq_id, ref DateTime date1, ref DateTime date2)
        {
            // This is 'prettify'. the funciton cacl 2 pretiiest frequency for siplaying.
            Frequency.FrequencyCode [] FrequencyArr = new Frequency.FrequencyCode [] 
                            {  Frequency.FrequencyCode.ANNUAL,
                                Frequency.FrequencyCode.QUARTERLY, 
                                Frequency.FrequencyCode.MONTHLY,
                                Frequency.FrequencyCode.DAILY,
                                Frequency.FrequencyCode.UNKNOWN };
            int freqIndex;
            //adjust end_date for estimating frequency
            date2 = Frequency.GetNextDate(date2, Frequency.FrequencyCode.DAILY);

            // UNKNOWN ends the array as a sentinel; if the loop reaches it, freq_id is left as the
            // caller passed it.
            for (freqIndex = 0; FrequencyArr[freqIndex] != Frequency.FrequencyCode.UNKNOWN; freqIndex++)
            {
                if(Frequency.IsDateValid(date1, FrequencyArr[freqIndex]) &&
                    Frequency.IsDateValid(date2, FrequencyArr[freqIndex]) )
                {
                    // date2 keeps its one-day shift on return, whichever way the method exits.
                    freq_id = FrequencyArr[freqIndex];
                    return;
                }
            }
        }

        /// <summary>
        /// Formats one period start by frequency: daily and weekly-style codes as "MMM dd, yyyy",
        /// monthly and bimonthly as "MMM yyyy", and annual, semiannual and quarterly as the year
        /// alone, with a suffix added below. Any other code yields an empty string. Month names
        /// follow the current culture.
        /// </summary>
        private string _Date2String4BasePeriod(Frequency.FrequencyCode freq_id, DateTime date)
        {
	        string res_buff = "";
            string quarter = "";

            switch (freq_id)
            {
                case Frequency.FrequencyCode.SEMIMONTHLY:
                case Frequency.FrequencyCode.TENDAY:
                case Frequency.FrequencyCode.WEEKLY_MONDAY:
                case Frequency.FrequencyCode.WEEKLY_TUESDAY:
                case Frequency.FrequencyCode.WEEKLY_WEDNESDAY:
                case Frequency.FrequencyCode.WEEKLY_THURSDAY:
                case Frequency.FrequencyCode.WEEKLY_FRIDAY:
                case Frequency.FrequencyCode.WEEKLY_SATURDAY:
                case Frequency.FrequencyCode.WEEKLY_SUNDAY:
                case Frequency.FrequencyCode.WEEKDAY:
                case Frequency.FrequencyCode.DAILY:
                case Frequency.FrequencyCode.BIWEEKLY1_MONDAY:
                case Frequency.FrequencyCode.BIWEEKLY1_TUESDAY:
                case Frequency.FrequencyCode.BIWEEKLY1_WEDNESDAY:
                case Frequency.FrequencyCode.BIWEEKLY1_THURSDAY:
                case Frequency.FrequencyCode.BIWEEKLY1_FRIDAY:
                case Frequency.FrequencyCode.BIWEEKLY1_SATURDAY:
                case Frequency.FrequencyCode.BIWEEKLY1_SUNDAY:
                case Frequency.FrequencyCode.BIWEEKLY2_MONDAY:
                case Frequency.FrequencyCode.BIWEEKLY2_TUESDAY:
                case Frequency.FrequencyCode.BIWEEKLY2_WEDNESDAY:
                case Frequency.FrequencyCode.BIWEEKLY2_THURSDAY:
                case Frequency.FrequencyCode.BIWEEKLY2_FRIDAY:
                case Frequency.FrequencyCode.BIWEEKLY2_SATURDAY:
                case Frequency.FrequencyCode.BIWEEKLY2_SUNDAY:
                                                res_buff = date.ToString("MMM dd, yyyy");
                                                break;
                case Frequency.FrequencyCode.BIMONTHLY_JANUARY:
                case Frequency.FrequencyCode.BIMONTHLY_FEBRUARY:
                case Frequency.FrequencyCode.MONTHLY:  
                                                res_buff = date.ToString("MMM yyyy");
                                                break;
                case Frequency.FrequencyCode.ANNUAL:
                case Frequency.FrequencyCode.SEMIANNUAL:
				case Frequency.FrequencyCode.QUARTERLY:
                                                res_buff = date.ToString("yyyy");
                                                break;
            }


            switch (freq_id)
            {
                // The quarter number comes from the month: August is month 8, (8-1)/3+1 = 3, so a
                // 2010 date prints "2010Q3".
                case Frequency.FrequencyCode.QUARTERLY: quarter = "Q" + (((date.Month - 1) / 3) + 1); break;
                // Half-years use the same formula with 6: August gives (8-1)/6+1 = 2, so a 2010
                // date prints "2010S2".
                case Frequency.FrequencyCode.SEMIANNUAL: quarter = "S" + (((date.Month - 1) / 6) + 1); break;
            }

            res_buff += quarter;

            return res_buff;
        }
        #endregion

        #region ICloneable Members

        /// <summary>
        /// MemberwiseClone leaves every reference field shared with the original, including
        /// bankIds, dataGroups and the SI attribute map. Only updateDate and navigation are then
        /// replaced, with the results of copy() and Clone(); if either is null, those calls throw
        /// NullReferenceException.
        /// </summary>
        public object Clone()
        {
            TimeseriesAttributes cloned = (TimeseriesAttributes)this.MemberwiseClone();
			cloned.updateDate  = (Utility.Timestamp)this.updateDate.copy();
			cloned.navigation  = (NavigationAttributes)this.navigation.Clone();
            
            return cloned;
        }
        #endregion
	}
}
