/*
 * Holds what is known about one time series besides its values: its identifier, attributes and
 * documentation, load and function status, rebase settings, moving-average period, calculation
 * frequency, formula, inclusion and weight, a synchronisation timestamp and a billing flag. A new
 * instance gets fresh attributes, documentation and identifier objects, status flags loadOK and
 * fnOK set to true, and NaN as the rebase value. Clone starts from MemberwiseClone and then swaps
 * in copies of the members that have their own Clone or copy methods, so changing those parts of a
 * clone leaves the original untouched.
 */
namespace LANBEFEN.Timeseries
{
    using LANBEFEN.Timeseries.Utility;
    using System;
    using System.Collections;

    [Serializable]
    public class TimeseriesMetadata : ICloneable
    {
        private TimeseriesAttributes m_attributes;
        private Frequency.FrequencyCode m_CalculateFrequency;
        private TimeseriesDocumentation m_documentation;
        private string m_Formula;
        private TimeseriesIdentifier m_identifier;
        private bool m_included;
        /// <summary>
        /// Null until set; Clone copies it through copy() only when it is present.
        /// </summary>
        private Interval m_intervalLoaded;
        private bool m_IsBillable;
        private bool m_loadOK;
        /// <summary>
        /// Starts null rather than empty, so readers must check for null before iterating.
        /// </summary>
        private ArrayList m_fnToApply;
        private string m_fnFailure;
        private bool m_fnOK;
        private bool m_nfOK;
        /// <summary>
        /// truncated and X12A_Truncated both start false and pass to clones unchanged.
        /// </summary>
        private bool m_truncated;
        private int m_nperMA;
        /// <summary>
        /// Both rebase dates start null; Clone copies each through copy() only when set.
        /// </summary>
        private TimeseriesDate m_RebaseDate1;
        private TimeseriesDate m_RebaseDate2;
        private bool m_RebaseFromStart;
        /// <summary>
        /// NaN compares unequal to every value, itself included, so tests against it need
        /// double.IsNaN.
        /// </summary>
        private double m_RebaseValue;
        private bool m_RecalcRebaseValue;
        /// <summary>
        /// default_initialization does not set this, so a new instance holds DateTime.MinValue
        /// until it is assigned.
        /// </summary>
        private DateTime m_synchTimestamp;
        private bool m_X12A_Truncated;
        private double m_weight;

        /// <summary>
        /// Attributes, documentation and identifier are created here so they are not null on a new
        /// instance. Clone calls Clone on all three without checking, so setting any of them to
        /// null makes Clone throw NullReferenceException.
        /// </summary>
        private void default_initialization()
        {
            this.m_attributes = new TimeseriesAttributes();
            this.m_documentation = new TimeseriesDocumentation();
            this.m_identifier = new TimeseriesIdentifier();
            // loadOK and fnOK start true and read true until something sets them false.
            this.m_loadOK = true;
            this.m_truncated = false;
            this.m_fnToApply = null;
            this.m_fnOK = true;
            this.m_fnFailure = null;
            this.m_nperMA = 0;
            this.m_RebaseDate1 = null;
            this.m_RebaseDate2 = null;
            this.m_RebaseFromStart = false;
            this.m_RebaseValue = double.NaN;
            this.m_RecalcRebaseValue = false;
            this.m_intervalLoaded = null;
            this.m_CalculateFrequency = Frequency.FrequencyCode.UNSPECIFIED;
            this.m_Formula = null;
            this.m_X12A_Truncated = false;
            this.m_included = false;
            this.m_weight = 0.0;
            this.m_IsBillable = false;
        }

        public TimeseriesMetadata()
        {
            this.default_initialization();
        }

        /// <summary>
        /// MemberwiseClone copies every field, so members not replaced below, such as the fnToApply
        /// list, end up shared by the original and the clone.
        /// </summary>
        public object Clone()
        {
            TimeseriesMetadata metadata = (TimeseriesMetadata)base.MemberwiseClone();
            // The casts assume each member's Clone returns its own type; any other type throws
            // InvalidCastException.
            metadata.attributes = (TimeseriesAttributes)this.attributes.Clone();
            metadata.documentation = (TimeseriesDocumentation)this.documentation.Clone();
            metadata.identifier = (TimeseriesIdentifier)this.identifier.Clone();
            // The interval and the two rebase dates are copied only when set; when null, the clone
            // keeps the null that MemberwiseClone already gave it.
            if (this.intervalLoaded != null)
            {
                metadata.intervalLoaded = this.intervalLoaded.copy();
            }
            if (this.RebaseDate1 != null)
            {
                metadata.RebaseDate1 = this.RebaseDate1.copy();
            }
            if (this.RebaseDate2 != null)
            {
                metadata.RebaseDate2 = this.RebaseDate2.copy();
            }
            metadata.RebaseFromStart = this.RebaseFromStart;
            metadata.RebaseValue = this.RebaseValue;
            metadata.RecalcRebaseValue = this.RecalcRebaseValue;
            metadata.CalculateFrequency = this.CalculateFrequency;
            metadata.Formula = this.Formula;
            metadata.included = this.included;
            metadata.weight = this.weight;
            metadata.synchTimestamp = this.synchTimestamp;
            return metadata;
        }

        public TimeseriesAttributes attributes
        {
            get
            {
                return this.m_attributes;
            }
            set
            {
                this.m_attributes = value;
            }
        }

        public Frequency.FrequencyCode CalculateFrequency
        {
            get
            {
                return this.m_CalculateFrequency;
            }
            set
            {
                this.m_CalculateFrequency = value;
            }
        }

        public TimeseriesDocumentation documentation
        {
            get
            {
                return this.m_documentation;
            }
            set
            {
                this.m_documentation = value;
            }
        }

        /// <summary>
        /// The setter accepts any list, null included, and stores the reference rather than a copy.
        /// </summary>
        public ArrayList fnToApply
        {
            get
            {
                return this.m_fnToApply;
            }
            set
            {
                this.m_fnToApply = value;
            }
        }

        public string Formula
        {
            get
            {
                return this.m_Formula;
            }
            set
            {
                this.m_Formula = value;
            }
        }

        public TimeseriesIdentifier identifier
        {
            get
            {
                return this.m_identifier;
            }
            set
            {
                this.m_identifier = value;
            }
        }

        public bool included
        {
            get
            {
                return this.m_included;
            }
            set
            {
                this.m_included = value;
            }
        }

        public Interval intervalLoaded
        {
            get
            {
                return this.m_intervalLoaded;
            }
            set
            {
                this.m_intervalLoaded = value;
            }
        }

        public bool IsBillable
        {
            get
            {
                return this.m_IsBillable;
            }
            set
            {
                this.m_IsBillable = value;
            }
        }

        public bool loadOK
        {
            get
            {
                return this.m_loadOK;
            }
            set
            {
                this.m_loadOK = value;
            }
        }

        public bool truncated
        {
            get
            {
                return this.m_truncated;
            }
            set
            {
                this.m_truncated = value;
            }
        }

        public bool fnOK
        {
            get
            {
                return this.m_fnOK;
            }
            set
            {
                this.m_fnOK = value;
            }
        }

        public string fnFailure
        {
            get
            {
                return this.m_fnFailure;
            }
            set
            {
                this.m_fnFailure = value;
            }
        }

        public int nperMA
        {
            get
            {
                return this.m_nperMA;
            }
            set
            {
                this.m_nperMA = value;
            }
        }

        public TimeseriesDate RebaseDate1
        {
            get
            {
                return this.m_RebaseDate1;
            }
            set
            {
                this.m_RebaseDate1 = value;
            }
        }

        public TimeseriesDate RebaseDate2
        {
            get
            {
                return this.m_RebaseDate2;
            }
            set
            {
                this.m_RebaseDate2 = value;
            }
        }

        public bool RebaseFromStart
        {
            get
            {
                return this.m_RebaseFromStart;
            }
            set
            {
                this.m_RebaseFromStart = value;
            }
        }

        public double RebaseValue
        {
            get
            {
                return this.m_RebaseValue;
            }
            set
            {
                this.m_RebaseValue = value;
            }
        }

        public bool RecalcRebaseValue
        {
            get
            {
                return this.m_RecalcRebaseValue;
            }
            set
            {
                this.m_RecalcRebaseValue = value;
            }
        }

        public DateTime synchTimestamp
        {
            get
            {
                return this.m_synchTimestamp;
            }
            set
            {
                this.m_synchTimestamp = value;
            }
        }

        public bool X12A_Truncated
        {
            get
            {
                return this.m_X12A_Truncated;
            }
            set
            {
                this.m_X12A_Truncated = value;
            }
        }

        /// <summary>
        /// Starts at 0.0, together with included set to false.
        /// </summary>
        public double weight
        {
            get
            {
                return this.m_weight;
            }
            set
            {
                this.m_weight = value;
            }
        }
    }
}
