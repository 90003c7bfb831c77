/*
 * Extends Timeseries with a user-defined series: its name, three formula strings and nine
 * descriptive strings. Most properties read and write straight through to the inherited metadata
 * and data objects or to the private CustomSeriesDescription. ConvertToLSObjectAttributes flattens
 * the series into a list of named LSAttribute entries, and ConvertFromLSAttributes reads such a
 * list back, so the list is the exchange form for export and import. Compare checks that a saved
 * series matches another one field by field and then value by value. When TimeseriesOptions are
 * supplied, it first works out which slice of the saved values the other series should hold. Clone
 * makes a copy whose data, metadata, description and attribute list are all cloned.
 */
using System;
using System.Collections.Generic;
using LANBEFEN.Timeseries;
using LANBEFEN.Timeseries.Utility;
using LANBEFEN.Application;
using LANBEFEN.Persistence.Navigation;

namespace MisaTro.DataInsight.LocalStorage
{
    /// <summary>
    /// Summary description for CustomSeries.
    /// </summary>
    [Serializable]
    public class CustomSeries : Timeseries, ICustomSeries, ICloneable
    {

        #region Attributes
        
        /// <summary>
        /// default name
        /// </summary>
        string m_name;
        /// <summary>
        /// Derived formula as it was entered by the user
        /// </summary>
        public string m_derivedFormula;
        /// <summary>
        /// Refresh Formula filled in the calculate part
        /// </summary>
        public string m_canonicalFormula;
        /// <summary>
        /// Refresh Formula filled in Custom Series
        /// </summary>
        public string m_refreshFormula;

        /// <summary>
        /// Custom Series description
        /// </summary>
        CustomSeriesDescription m_desc;
        /// <summary>
        /// list for series attributes export/import support
        /// </summary>
        List<LSAttribute> m_LSAttributes;
        #endregion

        #region Properties
        /// <summary>
        /// Setting the name also writes it to metadata.identifier.localStorageName, so the two stay
        /// equal. Metadata and its identifier must already exist when this setter runs.
        /// </summary>
        public string name
        {
            get { return m_name; }
            set
            {
                m_name = value;
                metadata.identifier.localStorageName = value;
            }
        }

        /// <summary>
        /// The identifier is stored on the inherited metadata, not in this class; assigning it
        /// replaces metadata.identifier, including the localStorageName that name wrote.
        /// </summary>
        public TimeseriesIdentifier identifier
        {
            get { return metadata.identifier; }
            set { metadata.identifier = value; }
        }

        /// <summary>
        /// Both labels live in metadata.documentation rather than in fields here, so Clone carries
        /// them over by cloning metadata.
        /// </summary>
        public string shortLabel
        {
            get { return metadata.documentation.shortLabel; }

            set { metadata.documentation.shortLabel = value; }
        }

        /// <summary>
        /// long version of the label
        /// </summary>
        public string longLabel
        {
            get { return metadata.documentation.longLabel; }

            set { metadata.documentation.longLabel = value; }
        }

        /// <summary>
        /// mps start date
        /// </summary>
        public DateTime startDate
        {
            get { return metadata.attributes.startDate; }
            set { metadata.attributes.startDate = value; }
        }

        /// <summary>
        /// mps end date
        /// </summary>
        public DateTime endDate
        {
            get { return metadata.attributes.endDate; }
            set { metadata.attributes.endDate = value; }
        }

        /// <summary>
        /// The integer frequency code. Building the dates of the Values attribute and rebuilding
        /// the interval from it both read this value, so it must be correct before either
        /// conversion touches values.
        /// </summary>
        public int frequencyId
        {
            get { return metadata.attributes.frequency; }
            set { metadata.attributes.frequency = value; }
        }

        /// <summary>
        /// Provides access to the refreshFormula.
        /// </summary>
        public string refreshFormula
        {
            get { return m_refreshFormula; }
            set { m_refreshFormula = value; }
        }

        /// <summary>
        /// Provides access to the derivedFormula.
        /// </summary>
        public string derivedFormula
        {
            get { return m_derivedFormula; }
            set { m_derivedFormula = value; }
        }

        /// <summary>
        /// Provides access to the canonicalFormula.
        /// </summary>
        public string canonicalFormula
        {
            get { return m_canonicalFormula; }
            set { m_canonicalFormula = value; }
        }
        
        /// <summary>
        /// This and the next eight descriptive strings are stored in m_desc, which both
        /// constructors create and Clone clones.
        /// </summary>
        public string geographicLocation
        {
            get { return m_desc.m_geographicLocation; }
            set { m_desc.m_geographicLocation = value; }
        }

        public string economicConcept
        {
            get { return m_desc.m_economicConcept; }
            set { m_desc.m_economicConcept = value; }
        }

        public string industry
        {
            get { return m_desc.m_industry; }
            set { m_desc.m_industry = value; }
        }

        public string source
        {
            get { return m_desc.m_source; }
            set { m_desc.m_source = value; }
        }

        public string scale
        {
            get { return m_desc.m_scale; }
            set { m_desc.m_scale = value; }
        }

        public string unit
        {
            get { return m_desc.m_unit; }
            set { m_desc.m_unit = value; }
        }

        public string basePeriod
        {
            get { return m_desc.m_basePeriod; }
            set { m_desc.m_basePeriod = value; }
        }

        public string seasonalAdjustment
        {
            get { return m_desc.m_seasonalAdjustment; }
            set { m_desc.m_seasonalAdjustment = value; }
        }

        public string realNominal
        {
            get { return m_desc.m_realNominal; }
            set { m_desc.m_realNominal = value; }
        }

        /// <summary>
        /// Kept in metadata.IsBillable. ConvertToLSObjectAttributes writes it as a PPV attribute
        /// only when it is true.
        /// </summary>
        public bool isBillable
        {
            get { return metadata.IsBillable; }
            set { metadata.IsBillable = value; }
        }        
        /// <summary>
        /// list for series attributes export/import support
        /// </summary>
        public List<LSAttribute> LSObjectAttributes
        {
            get { return m_LSAttributes; }
            set { m_LSAttributes = value;}
        }

        /// <summary>
        /// Exposes the inherited data.vector directly, so replacing it also replaces what Clone and
        /// CompareValues see through data.
        /// </summary>
        public TimeseriesDataVector values
        {
            get { return data.vector; }
            set { data.vector = value; }
        }
        #endregion

        #region Methods
        /// <summary>
        /// Constructor.
        /// </summary>
        public CustomSeries()
        {
            // The derived and canonical formulas start empty while refreshFormula stays null. Both
            // count as absent for conversion, which tests them with string.IsNullOrEmpty.
            m_LSAttributes = new List<LSAttribute>();
            m_derivedFormula = string.Empty;
            m_canonicalFormula = string.Empty;

            m_desc = new CustomSeriesDescription();
            isBillable = false;//initialized to false because the value is not set in the dlg
        }

        #region Constructors
        /// <summary>
        /// Creates an instance of CustomSeries.
        /// </summary>
        /// <param name="timeseries">Timeseries data.</param>
        /// <param name="desc">Custom Serie description.</param>
        public CustomSeries(Timeseries timeseries, CustomSeriesDescription desc)
            : base(timeseries)
        {
            // Runs after base(timeseries). Setting name here also writes the series name into
            // metadata.identifier.localStorageName.
            name = timeseries.metadata.identifier.getSeriesName();
            m_LSAttributes = new List<LSAttribute>();
            m_derivedFormula = string.Empty;
            m_canonicalFormula = string.Empty;
            
            //Only done fields which moved from Timeseries ( We need to use there fields ) 
            metadata.documentation.shortLabel = timeseries.metadata.documentation.shortLabel;
            metadata.documentation.longLabel = timeseries.metadata.documentation.longLabel;
           
            //Copy attributes
            metadata.attributes.startDate = timeseries.metadata.attributes.startDate;
            metadata.attributes.endDate = timeseries.metadata.attributes.endDate;
            metadata.attributes.frequency = timeseries.metadata.attributes.frequency;
             
            // Takes a cloned vector rather than the source's instance, so assigning the source's
            // vector afterwards does not replace this one.
            values = (TimeseriesDataVector)timeseries.data.vector.Clone();
            // Replaces metadata.attributes with a clone of the source's attributes, which carries
            // the start, end and frequency written above. Navigation is then cloned on its own, so
            // this series does not hold the source's navigation instance.
            metadata.attributes = (TimeseriesAttributes)timeseries.metadata.attributes.Clone();
            metadata.attributes.navigation = (NavigationAttributes)timeseries.metadata.attributes.navigation.Clone();

            // Built from desc rather than storing desc itself, so later edits through these
            // properties go to this series' own description object.
            m_desc = new CustomSeriesDescription(desc);
        }

        /// <summary>
        /// initialize JNC extra attributes
        /// </summary>
        void initDescFields(CustomSeriesDescription desc)
        {
        }
        #endregion

        #region Conversion Methods
        /// <summary>
        /// Rebuilds m_LSAttributes from scratch on each call, discarding any earlier list. Entries
        /// are appended in a fixed order: labels, dates, frequency, PPV, formulas, descriptive
        /// strings, then Values. Putting frequency before Values lets ConvertFromLSAttributes
        /// rebuild the interval with the right frequency.
        /// </summary>
        public void ConvertToLSObjectAttributes()
        {
            m_LSAttributes = new List<LSAttribute>();
            LSAttribute attribute;
            ObjectAttributeValue value;

            // Optional strings are written only when non-empty, so a null or empty value produces
            // no attribute and leaves the target unchanged when the list is read back.
            if (!string.IsNullOrEmpty(shortLabel))
            {
                attribute = new LSAttribute();
                attribute.attributeName = UserProfile.SeriesAttributesCodes.ShortLabel;
                attribute.attributeDatatype = AttributeDatatypes.stringType;
                attribute.dictionary = null; // User Defined

                attribute.valueList = new List<ObjectAttributeValue>();
                value = new ObjectAttributeValue();
                value.valueStr = shortLabel;
                attribute.valueList.Add(value);
                m_LSAttributes.Add(attribute);
            }

            if (!string.IsNullOrEmpty(longLabel))
            {
                attribute = new LSAttribute();
                attribute.attributeName = UserProfile.SeriesAttributesCodes.LongLabel;
                attribute.attributeDatatype = AttributeDatatypes.stringType;
                attribute.dictionary = null; // User Defined

                attribute.valueList = new List<ObjectAttributeValue>();
                value = new ObjectAttributeValue();
                value.valueStr = longLabel;
                attribute.valueList.Add(value);
                m_LSAttributes.Add(attribute);
            }

                // Start date, end date and frequency are written unconditionally, even when they
                // still hold default values.
                attribute = new LSAttribute();
                attribute.attributeName = UserProfile.SeriesAttributesCodes.StartDate;
                attribute.attributeDatatype = AttributeDatatypes.datetimeType;
                attribute.dictionary = null; // User Defined

                value = new ObjectAttributeValue();
                value.valueDate = startDate;
                attribute.valueList.Add(value);
                m_LSAttributes.Add(attribute);

                attribute = new LSAttribute();
                attribute.attributeName = UserProfile.SeriesAttributesCodes.EndDate;
                attribute.attributeDatatype = AttributeDatatypes.datetimeType;
                attribute.dictionary = null; // User Defined

                value = new ObjectAttributeValue();
                value.valueDate = endDate;
                attribute.valueList = new List<ObjectAttributeValue>();
                attribute.valueList.Add(value);
                m_LSAttributes.Add(attribute);

                attribute = new LSAttribute();
                attribute.attributeName = UserProfile.SeriesAttributesCodes.FrequencyIdentifier;

                attribute.attributeDatatype = AttributeDatatypes.stringType;
                // The frequency code is stored as decimal text with a frequency dictionary.
                // ConvertFromLSAttributes parses it back with Convert.ToInt32.
                attribute.dictionary = new LSDictionary(DictionaryTypes.frequency);
                value = new ObjectAttributeValue();
                value.valueStr = frequencyId.ToString();
                attribute.valueList = new List<ObjectAttributeValue>();
                attribute.valueList.Add(value);
                m_LSAttributes.Add(attribute);

            // Billable series are marked by an integer attribute holding 1. A non-billable series
            // writes no attribute, and reading one back only sets isBillable when the value equals
            // 1.
            if (isBillable)
            {
                attribute = new LSAttribute();
                attribute.attributeName = UserProfile.SeriesAttributesCodes.PPV;
                attribute.attributeDatatype = AttributeDatatypes.integerType;
                attribute.dictionary = null; // not defined.

                value = new ObjectAttributeValue();
                value.valueInt = 1;
                attribute.valueList = new List<ObjectAttributeValue>();
                attribute.valueList.Add(value);
                m_LSAttributes.Add(attribute);
            }

            if (!string.IsNullOrEmpty(refreshFormula))
            {
                attribute = new LSAttribute();
                attribute.attributeName = UserProfile.SeriesAttributesCodes.CustomSeriesRefreshFormula;
                attribute.attributeDatatype = AttributeDatatypes.stringType;
                attribute.dictionary = null;

                value = new ObjectAttributeValue();
                value.valueStr = refreshFormula;
                attribute.valueList = new List<ObjectAttributeValue>();
                attribute.valueList.Add(value);
                m_LSAttributes.Add(attribute);
            }

            if (!string.IsNullOrEmpty(derivedFormula))
            {
                attribute = new LSAttribute();
                attribute.attributeName = UserProfile.SeriesAttributesCodes.CustomSeriesDerivedFormula;
                attribute.attributeDatatype = AttributeDatatypes.stringType;
                attribute.dictionary = null;

                value = new ObjectAttributeValue();
                value.valueStr = derivedFormula;
                attribute.valueList = new List<ObjectAttributeValue>();
                attribute.valueList.Add(value);
                m_LSAttributes.Add(attribute);
            }

            if (!string.IsNullOrEmpty(canonicalFormula))
            {
                attribute = new LSAttribute();
                attribute.attributeName = UserProfile.SeriesAttributesCodes.CustomSeriesCanonicalFormula;
                attribute.attributeDatatype = AttributeDatatypes.stringType;
                attribute.dictionary = null;

                value = new ObjectAttributeValue();
                value.valueStr = canonicalFormula;
                attribute.valueList = new List<ObjectAttributeValue>();
                attribute.valueList.Add(value);
                m_LSAttributes.Add(attribute);
            }

            if (!string.IsNullOrEmpty(geographicLocation))
            {
                attribute = new LSAttribute();
                attribute.attributeName = UserProfile.SeriesAttributesCodes.CustomSeriesGeographicLocation;
                attribute.attributeDatatype = AttributeDatatypes.stringType;
                attribute.dictionary = null;

                value = new ObjectAttributeValue();
                value.valueStr = geographicLocation;
                attribute.valueList = new List<ObjectAttributeValue>();
                attribute.valueList.Add(value);
                m_LSAttributes.Add(attribute);
            }

            if (!string.IsNullOrEmpty(economicConcept))
            {
                attribute = new LSAttribute();
                attribute.attributeName = UserProfile.SeriesAttributesCodes.CustomSeriesEconomicConcept;
                attribute.attributeDatatype = AttributeDatatypes.stringType;
                attribute.dictionary = null;

                value = new ObjectAttributeValue();
                value.valueStr = economicConcept;
                attribute.valueList = new List<ObjectAttributeValue>();
                attribute.valueList.Add(value);
                m_LSAttributes.Add(attribute);
            }

            if (!string.IsNullOrEmpty(industry))
            {
                attribute = new LSAttribute();
                attribute.attributeName = UserProfile.SeriesAttributesCodes.CustomSeriesIndustry;
                attribute.attributeDatatype = AttributeDatatypes.stringType;
                attribute.dictionary = null;

                value = new ObjectAttributeValue();
                value.valueStr = industry;
                attribute.valueList = new List<ObjectAttributeValue>();
                attribute.valueList.Add(value);
                m_LSAttributes.Add(attribute);
            }

            if (!string.IsNullOrEmpty(source))
            {
                attribute = new LSAttribute();
                attribute.attributeName = UserProfile.SeriesAttributesCodes.CustomSeriesSource;
                attribute.attributeDatatype = AttributeDatatypes.stringType;
                attribute.dictionary = null;

                value = new ObjectAttributeValue();
                value.valueStr = source;
                attribute.valueList = new List<ObjectAttributeValue>();
                attribute.valueList.Add(value);
                m_LSAttributes.Add(attribute);
            }

            if (!string.IsNullOrEmpty(scale))
            {
                attribute = new LSAttribute();
                attribute.attributeName = UserProfile.SeriesAttributesCodes.CustomSeriesScale;
                attribute.attributeDatatype = AttributeDatatypes.stringType;
                attribute.dictionary = null;

                value = new ObjectAttributeValue();
                value.valueStr = scale;
                attribute.valueList = new List<ObjectAttributeValue>();
                attribute.valueList.Add(value);
                m_LSAttributes.Add(attribute);
            }

            if (!string.IsNullOrEmpty(unit))
            {
                attribute = new LSAttribute();
                attribute.attributeName = UserProfile.SeriesAttributesCodes.CustomSeriesUnit;
                attribute.attributeDatatype = AttributeDatatypes.stringType;
                attribute.dictionary = null;

                value = new ObjectAttributeValue();
                value.valueStr = unit;
                attribute.valueList = new List<ObjectAttributeValue>();
                attribute.valueList.Add(value);
                m_LSAttributes.Add(attribute);
            }

            if (!string.IsNullOrEmpty(basePeriod))
            {
                attribute = new LSAttribute();
                attribute.attributeName = UserProfile.SeriesAttributesCodes.BasePeriod;
                attribute.attributeDatatype = AttributeDatatypes.stringType;
                attribute.dictionary = null;

                value = new ObjectAttributeValue();
                value.valueStr = basePeriod;
                attribute.valueList = new List<ObjectAttributeValue>();
                attribute.valueList.Add(value);
                m_LSAttributes.Add(attribute); 
            }

            if (!string.IsNullOrEmpty(seasonalAdjustment))
            {
                attribute = new LSAttribute();
                attribute.attributeName = UserProfile.SeriesAttributesCodes.CustomSeriesSeasonalAdjustment;
                attribute.attributeDatatype = AttributeDatatypes.stringType;
                attribute.dictionary = null;

                value = new ObjectAttributeValue();
                value.valueStr = seasonalAdjustment;
                attribute.valueList = new List<ObjectAttributeValue>();
                attribute.valueList.Add(value);
                m_LSAttributes.Add(attribute);
            }

            if (!string.IsNullOrEmpty(realNominal))
            {
                attribute = new LSAttribute();
                attribute.attributeName = UserProfile.SeriesAttributesCodes.CustomSeriesRealNominal;
                attribute.attributeDatatype = AttributeDatatypes.stringType;
                attribute.dictionary = null;

                value = new ObjectAttributeValue();
                value.valueStr = realNominal;
                attribute.valueList = new List<ObjectAttributeValue>();
                attribute.valueList.Add(value);
                m_LSAttributes.Add(attribute);
            }

            // Skipped when there are no values. Otherwise a single attribute holds one entry per
            // value, each pairing the value with its period date.
            if (values != null && values.values != null && values.values.Length > 0)
            {
                DateTime currentDate = values.interval.start.toCalendarDate().toDateTime();

                LSAttribute attributeValues = new LSAttribute();

                attributeValues.attributeName = UserProfile.SeriesAttributesCodes.Values;
                attributeValues.attributeDatatype = AttributeDatatypes.doubleType;
                attributeValues.dictionary = null;

                foreach (double tmpValue in values.values)
                {
                    double value2 = (double)tmpValue;

                    value = new ObjectAttributeValue();
                    value.valueDate = currentDate;
                    value.valueReal = value2;
                    attributeValues.valueList.Add(value);

                    // Steps one period of frequencyId per value. For three values starting at
                    // period S, the dates are S, S plus one period and S plus two periods, so the
                    // last date is the series end.
                    currentDate = GetDateByOffset(currentDate, frequencyId, 1);
                }

                m_LSAttributes.Add(attributeValues);
            }

           
        }

        /// <summary>
        /// Provide the function which is the same as TimeseriesUtility GetDateByOffset but with
        /// different purpose ( to get end date from values )
        /// </summary>
        internal static DateTime GetDateByOffset(DateTime date, int frequency, int offset)
        {
            // Moves date by offset periods of the given frequency through PeriodicDate. Callers
            // pass 1 to step forward, -1 to step back, or the offset of a CalendarCurrentDate.
            CalendarDate tmpDate = new CalendarDate(date);
            PeriodicDate tmpPeriodicDate = new PeriodicDate(new Frequency(frequency), tmpDate);

            tmpPeriodicDate.advancePeriods(offset);
            return tmpPeriodicDate.toCalendarDate().toDateTime();
        }

        /// <summary>
        /// Applies m_LSAttributes to this series in list order, so a later entry with the same name
        /// overwrites an earlier one. Names that match no case are ignored, and properties with no
        /// matching attribute keep their current values. Every handled entry reads valueList[0],
        /// which throws if its valueList is empty.
        /// </summary>
        public void ConvertFromLSAttributes()
        {
            foreach (LSAttribute tmpAttribute in m_LSAttributes)
            {
                switch (tmpAttribute.attributeName)
                {
                    case UserProfile.SeriesAttributesCodes.ShortLabel:
                        shortLabel = tmpAttribute.valueList[0].valueStr;
                        break;
                    case UserProfile.SeriesAttributesCodes.LongLabel:
                        longLabel = tmpAttribute.valueList[0].valueStr;
                        break;
                    case UserProfile.SeriesAttributesCodes.StartDate:
                        startDate = tmpAttribute.valueList[0].valueDate;
                        break;
                    case UserProfile.SeriesAttributesCodes.EndDate:
                        endDate = tmpAttribute.valueList[0].valueDate;
                        break;
                    case UserProfile.SeriesAttributesCodes.FrequencyIdentifier:
                        // Convert.ToInt32 turns null into 0 and throws FormatException on text
                        // that is not an integer.
                        frequencyId = Convert.ToInt32(tmpAttribute.valueList[0].valueStr);
                        break;
                    case UserProfile.SeriesAttributesCodes.PPV:
                        isBillable = (tmpAttribute.valueList[0].valueInt == 1);
                        break;
                    case UserProfile.SeriesAttributesCodes.CustomSeriesRefreshFormula:     
                        m_refreshFormula = tmpAttribute.valueList[0].valueStr;
                        break;
                    case UserProfile.SeriesAttributesCodes.CustomSeriesDerivedFormula:     
                        m_derivedFormula = tmpAttribute.valueList[0].valueStr;
                        break;
                    case UserProfile.SeriesAttributesCodes.CustomSeriesCanonicalFormula:
                        m_canonicalFormula = tmpAttribute.valueList[0].valueStr;
                        break;
                     case UserProfile.SeriesAttributesCodes.CustomSeriesGeographicLocation:
                        geographicLocation = tmpAttribute.valueList[0].valueStr;
                        break;
                    case UserProfile.SeriesAttributesCodes.CustomSeriesEconomicConcept:
                        economicConcept = tmpAttribute.valueList[0].valueStr;
                        break;
                    case UserProfile.SeriesAttributesCodes.CustomSeriesIndustry:
                        industry = tmpAttribute.valueList[0].valueStr;
                        break;
                    case UserProfile.SeriesAttributesCodes.CustomSeriesSource:
                        source = tmpAttribute.valueList[0].valueStr;
                        break;
                    case UserProfile.SeriesAttributesCodes.CustomSeriesScale:
                        scale = tmpAttribute.valueList[0].valueStr;
                        break;
                    case UserProfile.SeriesAttributesCodes.CustomSeriesUnit:
                        unit = tmpAttribute.valueList[0].valueStr;
                        break;
                    case UserProfile.SeriesAttributesCodes.BasePeriod:
                        basePeriod = tmpAttribute.valueList[0].valueStr;
                        break;
                    case UserProfile.SeriesAttributesCodes.CustomSeriesSeasonalAdjustment:
                        seasonalAdjustment = tmpAttribute.valueList[0].valueStr;
                        break;
                    case UserProfile.SeriesAttributesCodes.CustomSeriesRealNominal:
                        realNominal = tmpAttribute.valueList[0].valueStr;
                        break;

                    case UserProfile.SeriesAttributesCodes.Values:
                        // Rebuilds the vector's interval from the stored dates and uses
                        // frequencyId as it stands at this point. A Frequency entry that comes
                        // later in the list does not affect this interval.
                        data.vector.interval = new Interval();
                        data.vector.interval.start = new CalendarDate(tmpAttribute.valueList[0].valueDate);
                        // The interval runs from the first entry's date to the last entry's date,
                        // and values are copied in list order. For entries dated S, S+1 and S+2,
                        // the start is S, the end is S+2 and the array holds three values.
                        data.vector.interval.end = new CalendarDate(tmpAttribute.valueList[tmpAttribute.valueList.Count- 1].valueDate);
                        data.vector.interval.frequency = new Frequency(frequencyId);
                        data.vector.values = new double[tmpAttribute.valueList.Count];
                        for (int count = 0; count < tmpAttribute.valueList.Count; count++)
                        {
                            data.vector.values[count] = tmpAttribute.valueList[count].valueReal;
                        }
                        
                        break;
                }
            }
        }

        /// <summary>
        /// If options are presented, they should be applied during comparison of the saved CS.
        /// </summary>
        public bool Compare(CustomSeries otherCustomSeries, TimeseriesOptions timeseriesOptions)
        {
            // Dates are compared through their default string form, which follows the current
            // culture. Parts that format omits, such as fractions of a second, do not count.
            // Strings are compared with ordinal ==, where null equals only null.
            DateTime tempDate = this.endDate;
            if (tempDate.ToString() == otherCustomSeries.endDate.ToString() &&
                this.frequencyId == otherCustomSeries.frequencyId &&
                this.longLabel == otherCustomSeries.longLabel &&
                this.name == otherCustomSeries.name &&
                this.shortLabel == otherCustomSeries.shortLabel)
            {
                tempDate = this.startDate;
                if (tempDate.ToString() == otherCustomSeries.startDate.ToString() &&
                    this.refreshFormula == otherCustomSeries.refreshFormula &&
                    this.derivedFormula == otherCustomSeries.derivedFormula &&
                    this.canonicalFormula == otherCustomSeries.canonicalFormula && 
                    this.geographicLocation == otherCustomSeries.geographicLocation && 
                    this.economicConcept == otherCustomSeries.economicConcept && 
                    this.industry == otherCustomSeries.industry && 
                    this.source == otherCustomSeries.source && 
                    this.scale == otherCustomSeries.scale && 
                    this.unit == otherCustomSeries.unit && 
                    this.basePeriod == otherCustomSeries.basePeriod && 
                    this.seasonalAdjustment == otherCustomSeries.seasonalAdjustment && 
                    this.realNominal == otherCustomSeries.realNominal)
                {
                    // Runs only when every descriptive field matched; the values are compared
                    // last.
                    return CompareValues(otherCustomSeries.data.vector, timeseriesOptions);
                }
            }

            return false;
        }

        /// <summary>
        /// Without options, values match only if the start periods are equal (compared as strings),
        /// the lengths are equal and each double is exactly equal. NaN never equals NaN under !=,
        /// so a series containing NaN never matches itself.
        /// </summary>
        private bool CompareValues(TimeseriesDataVector timeseriesDataVector, TimeseriesOptions timeseriesOptions)
        {
            #region sanityCheck
            // Both sides having no values counts as a match, whether this series has no vector or
            // a vector with no array.
            if(this.values == null && timeseriesDataVector.values == null) // had local storage but no mps values stored
                return true;
            if(this.values.values == null && timeseriesDataVector.values == null) // had local storage but no mps values stored
                return true;
            #endregion sanityCheck

            #region Check Options, if present
            // When options are present, this check replaces the plain comparison entirely.
            if(timeseriesOptions != null)
            {
                return CheckValuesAgainstOptionsAndCompare(timeseriesDataVector, timeseriesOptions);
            }
            #endregion Check Options, if present  // otherwise do the comparison we always did.

            if(this.values.interval.start.ToString() != timeseriesDataVector.interval.start.ToString())
                return false;
            if(this.values.values.Length != timeseriesDataVector.values.Length)
                return false;
            bool areEqual = true;
            for(int i=0; i<this.values.values.Length; i++)
            {
                if(this.values.values[i] != timeseriesDataVector.values[i])
                {
                    areEqual = false;
                    break;
                }
            }
            return areEqual;
        }

        /*   this method performs "virtual Update" in the sense that it extrapolates
         *   from the saved custom series to what the user should have saved - based
         *   on the current settings in the Frequency, SaveValues and UpdateStart
         *   fields of the panel.
         */
        private bool CheckValuesAgainstOptionsAndCompare(TimeseriesDataVector timeseriesDataVector, TimeseriesOptions timeseriesOptions)
        {
            // Works out which part of the saved values the other vector should hold under the
            // options, and checks its start, its end, then each value. With no option start, the
            // two start periods must match as strings.
            if(timeseriesOptions.interval.start == null)
            {
                if(this.values.interval.start.ToString() != timeseriesDataVector.interval.start.ToString())
                    return false;
            }

            // A fixed option start. If it lies before the saved start, the other vector must begin
            // at the saved start. Otherwise the saved start is advanced period by period toward
            // the option start.
            if(timeseriesOptions.interval.start is CalendarDate)
            {
                DateTime savedStart = (timeseriesOptions.interval.start as CalendarDate).toDateTime();
                DateTime actualStart = (this.data.vector.interval.start as CalendarDate).toDateTime();

                if(savedStart < actualStart)
                {
                    if(actualStart.ToString() != timeseriesDataVector.interval.start.toCalendarDate().toDateTime().ToString())
                        return false;
                }
                else
                {
                    // i is incremented on every length test, even the last one that fails. With
                    // count 3 and the target never reached, three advances leave i at 4, which is
                    // greater than count and means the range runs past the saved data. That also
                    // happens when the third advance reaches the target exactly.
                    int count = this.values.values.Length;
                    int i=0;
                    DateTime incrementDate = actualStart;
                    while(i++ < count && incrementDate < savedStart)
                    {
                        incrementDate = CustomSeries.GetDateByOffset(incrementDate, timeseriesDataVector.interval.frequency.code, 1);
                    }

                    // Once the option start lies beyond the saved values, only an empty other
                    // vector matches.
                    if(i > count)
                    {
                        if(timeseriesDataVector.values != null && timeseriesDataVector.values.Length > 0)    // NOT empty ... 
                            return false;
                        else
                            return true;
                    }
                    else
                    {
                        if(incrementDate.ToString() != timeseriesDataVector.interval.start.toCalendarDate().toDateTime().ToString())
                            return false;
                    }
                }
            }

            // A start given as a number of periods fails when the other vector holds more than
            // that number plus one values. For example, 5 periods against 7 values fails, because
            // 5 is less than 6.
            if(timeseriesOptions.interval.start is NumberOfPeriodsDate)
            {
                NumberOfPeriodsDate timeseriesStart = timeseriesOptions.interval.start as NumberOfPeriodsDate;
                if(timeseriesStart.numberOfPeriods < timeseriesDataVector.values.Length-1) // inflexible, but shouldn't matter if working right
                    return false;
            }

            if(timeseriesOptions.interval.start is DateSpan)
            {
                DateSpan timeSpan = timeseriesOptions.interval.start as DateSpan;
                
                // A span start is measured back from the other vector's end: years directly,
                // quarters as three months each, months directly. Math.Abs makes the sign of
                // Number irrelevant.
                DateTime savedEnd = timeseriesDataVector.interval.end.toCalendarDate().toDateTime();
                DateTime desiredStart = DateTime.MinValue;
                // Any other unit leaves desiredStart at DateTime.MinValue, so the loop below does
                // not move the saved start.
                switch(timeSpan.Units)
                {
                    case LANBEFEN.Timeseries.Utility.DateSpan.TimeUnits.Years:
                        desiredStart = savedEnd.AddYears(-Math.Abs(timeSpan.Number));
                        break;
                    case LANBEFEN.Timeseries.Utility.DateSpan.TimeUnits.Quarters:
                        desiredStart = savedEnd.AddMonths(-Math.Abs(timeSpan.Number*3));
                        break;
                    case LANBEFEN.Timeseries.Utility.DateSpan.TimeUnits.Months:
                        desiredStart = savedEnd.AddMonths(-Math.Abs(timeSpan.Number));
                        break;
                }

                DateTime actualStart = (this.data.vector.interval.start as CalendarDate).toDateTime();

                // Moves the saved start forward by whole periods until it reaches desiredStart.
                // The result must equal the other vector's start.
                while(actualStart < desiredStart)
                {
                    actualStart = GetDateByOffset(actualStart, timeseriesDataVector.interval.frequency.code, 1);
                }

                if(actualStart.ToString() != timeseriesDataVector.interval.start.toCalendarDate().toDateTime().ToString())
                {
                    return false;
                }
            }

            // Without an option end, the two end periods must match as strings.
            if(timeseriesOptions.interval.end == null)
            {
                if(this.data.vector.interval.end.ToString() != timeseriesDataVector.interval.end.ToString())
                    return false;
            }

            if(timeseriesOptions.interval.end != null)
            {
                DateTime savedEnd;
                // A CalendarCurrentDate end is the current date shifted by its offset in periods;
                // any other end is read as a CalendarDate.
                if(timeseriesOptions.interval.end is CalendarCurrentDate)
                {
                    CalendarCurrentDate currentDate = timeseriesOptions.interval.end as CalendarCurrentDate;
                    savedEnd = CustomSeries.GetDateByOffset(currentDate.toDateTime(), timeseriesDataVector.interval.frequency.code, currentDate.offset);
                }
                else
                {
                    savedEnd = (timeseriesOptions.interval.end as CalendarDate).toDateTime();
                }

                // An option end before the saved start selects nothing, so only an empty other
                // vector matches.
                if(savedEnd < (this.data.vector.interval.start as CalendarDate).toDateTime())
                {
                    if(timeseriesDataVector.values != null && timeseriesDataVector.values.Length > 0)    // NOT empty ... 
                        return false;
                    else
                        return true;
                }
                else
                {
                    DateTime actualEnd = (this.data.vector.interval.end as CalendarDate).toDateTime();

                    // Steps the saved end back one period at a time until it is not after the
                    // option end. The result must equal the other vector's end.
                    while(actualEnd > savedEnd)
                    {
                        actualEnd = GetDateByOffset(actualEnd, timeseriesDataVector.interval.frequency.code, -1);
                    }

                    if(actualEnd.ToString() != timeseriesDataVector.interval.end.toCalendarDate().toDateTime().ToString())
                    {
                        return false;
                    }
                }
            }
            // compute the offset

            DateTime savedsStart = this.data.vector.interval.start.toCalendarDate().toDateTime();
            // startDelta counts the periods from the saved start to the other vector's start. If
            // the other vector starts two periods later, startDelta is 2 and its first value is
            // compared with saved value 2.
            DateTime updateStart = timeseriesDataVector.interval.start.toCalendarDate().toDateTime();
            int startDelta = 0;
            while(savedsStart < updateStart)
            {
                startDelta++;
                savedsStart = CustomSeries.GetDateByOffset(savedsStart, timeseriesDataVector.interval.frequency.code, 1);
            }

            // Compares every value of the other vector against the saved values shifted by
            // startDelta, and fails at the first difference.
            int compareCount = timeseriesDataVector.values.Length;
            for(int i=0; i<compareCount; i++)
            {
                if(this.data.vector.values[startDelta+i] != timeseriesDataVector.values[i])
                {
                    return false;
                }
            }

            return true;
        }

        public object Clone()
        {
            // MemberwiseClone copies every field, then the mutable parts are replaced: data,
            // metadata, the description and each attribute are cloned, so the copy shares none of
            // them with the original. The formula strings and name stay shared, which is harmless
            // because strings are immutable.
            CustomSeries outCustomSeries = (CustomSeries)this.MemberwiseClone();
            outCustomSeries.data = (TimeseriesData)data.Clone();
            outCustomSeries.metadata = (TimeseriesMetadata)metadata.Clone();
            outCustomSeries.m_desc = (CustomSeriesDescription)m_desc.Clone();
            outCustomSeries.m_LSAttributes = new List<LSAttribute>();
            foreach (LSAttribute tmpAttr in m_LSAttributes)
            {
                outCustomSeries.m_LSAttributes.Add((LSAttribute)tmpAttr.Clone());
            }
            return outCustomSeries;
        }
        #endregion
        #endregion
    }
}
