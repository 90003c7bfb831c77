using System;
using System.Xml.Serialization;

namespace LANBEFEN.Timeseries
{
	/// <summary>
	/// Class to manage a vector of double-precision values indexed
	/// by an interval.
	/// </summary>
	[Serializable]
    [XmlInclude(typeof(LANBEFEN.Timeseries.Utility.CalendarDate))]
    public class TimeseriesDataVector : ICloneable
	{
		/// <summary>
		/// Instance variables
		/// </summary>
		private double[] m_values;
		private LANBEFEN.Timeseries.Utility.Interval m_interval;
		private bool m_reversed;

		/// <summary>
		/// Array of comparison values.
		/// </summary>
		private double[] m_bc;

		/// <summary>
		/// Start date of the comparison values.
		/// </summary>
		private LANBEFEN.Timeseries.Utility.PeriodicDate m_bcsd;

        #region initialization
        private void default_initialization()
        {
            m_values = null;
            m_interval = null;
            m_reversed = false;
            m_bc = null;
            m_bcsd = null;
       }
        #endregion

		#region constructors

		/// <summary>
		/// Class default constructor
		/// </summary>
		public TimeseriesDataVector()
		{
            default_initialization();
		}

		/// <summary>
		/// Create new instance.
		/// </summary>
		public TimeseriesDataVector(int n) 
		{
            default_initialization();
			this.m_values = new double[n];
		}

		/// <summary>
		/// Auxiliary constructor.
		/// </summary>
		/// <param name="values"></param>
		/// <param name="interval"></param>
        public TimeseriesDataVector(double[] values, LANBEFEN.Timeseries.Utility.Interval interval)
		{
            default_initialization();
			this.m_values = values;
			this.m_interval = interval;
		}
		#endregion

		/// <summary>
		/// Return the number of elements in the vector.
		/// </summary>
		/// <returns></returns>
		public int size()
		{
			if(this.m_values == null)
				return 0;
			else
				return this.m_values.Length;
		}

		#region properties
		/// <summary>
		/// Return double array of data.
		/// </summary>
		public double[] values
		{
			get { return this.m_values; }
			set { this.m_values = value; }
		}

		/// <summary>
		/// Get interval of this vector.
		/// </summary>
		public LANBEFEN.Timeseries.Utility.Interval interval
		{
			get { return this.m_interval; }
			set { this.m_interval = value; }
		}

		/// <summary>
		/// Data are reversed.
		/// </summary>
		public bool reversed
		{
			get { return this.m_reversed; }
			set { this.m_reversed = value; }
		}

        /// <summary>
        /// Get comparison values.
        /// </summary>
        public double[] bc
        {
            get { return this.m_bc; }
            set { this.m_bc = value; }
        }

        /// <summary>
        /// Get comparison series start date
        /// </summary>
        public LANBEFEN.Timeseries.Utility.PeriodicDate bcsd
        {
            get { return this.m_bcsd; }
            set { this.m_bcsd = value; }
        }
        #endregion

        /// <summary>
        /// Returns a datavector with the comparison series as the main dv and bc's values are always null
        /// </summary>
        /// <returns></returns>
        public TimeseriesDataVector bc2dv()
        {
            TimeseriesDataVector rv = null;
            if (this.bc != null)
            {
                rv = new TimeseriesDataVector();
                // The returned vector shares the bc array. The in-place operations run on it
                // therefore change this.bc directly, before it is reassigned.
                rv.values = this.bc;
                // The start date is copied so that advancing the end date does not move this
                // instance's bcsd.
                LANBEFEN.Timeseries.Utility.PeriodicDate pd1 = (LANBEFEN.Timeseries.Utility.PeriodicDate)this.bcsd.copy();
                LANBEFEN.Timeseries.Utility.PeriodicDate pd2 = (LANBEFEN.Timeseries.Utility.PeriodicDate)pd1.copy();
                // The end date is the start plus Length - 1 periods. For example, 4 quarterly
                // values starting in Q1 end in Q4. The frequency is taken from the main interval,
                // so bcsd is assumed to share it.
                pd2.advancePeriods(this.bc.Length - 1);
                LANBEFEN.Timeseries.Utility.Frequency freq = this.interval.frequency.copy();
                LANBEFEN.Timeseries.Utility.CalendarDate dtfrom = pd1.toCalendarDate();
                LANBEFEN.Timeseries.Utility.CalendarDate dtto = pd2.toCalendarDate();
                LANBEFEN.Timeseries.Utility.Interval intvl = new LANBEFEN.Timeseries.Utility.Interval(freq, dtfrom, dtto);
                rv.interval = intvl;
                rv.bc = null;
                rv.bcsd = null;
            }
            return rv;
        }

        /// <summary>
        /// Fills values vector with an input double content.
        /// </summary>
        /// <param name="d">Double content to be filled in</param>
        public void fillWith(double d)
        {
            if (this.size() > 0)
            {
                for (int i = 0; i < this.size(); i++)
                {
                    this.values[i] = d;
                }
            }
        }

        /// <summary>
        /// Obtain values array in a reversed order.
        /// </summary>
        public void reverse()
        {
            // The flag makes reverse one-way: a second call does nothing, so the order is never
            // flipped back.
            if (!this.reversed)
            {
                int aLen = this.size();
                if (aLen > 1)
                {
                    double temp;
                    aLen--;
                    // i and aLen move towards each other, swapping pairs. For an odd length the
                    // middle element stays in place.
                    for (int i=0; i < aLen; aLen--, i++)
                    {
                        temp = this.values[i];
                        this.values[i] = this.values[aLen];
                        this.values[aLen] = temp;
                    }
                }
                this.reversed = true;
            }
        }

		/// <summary>
		/// Replace the NaNs by the previous values, considering only weekdays for 
		/// series for which the Interval.start has a calendar date.
		/// </summary>
		/// <param name="endDate">End date</param>
        public void replaceNAs(LANBEFEN.Timeseries.Utility.TimeseriesDate endDate)
		{
			// Support only daily and weekday
			if((this.interval == null) || (!(this.interval.frequency.isDaily() || this.interval.frequency.isWeekDay()))) return;

			// Process the values
			int n = this.size();
			if(n > 0)
			{
				double t_value = double.NaN;

				// Obtain the first comparison value considering weekdays only
				if((this.bc != null) && this.bc.Length > 0)
				{
					bool bFirstFound = false;
					int j = 1;
					do
					{
						t_value = this.bc[this.bc.Length-j];
						if(!double.IsNaN(t_value)) bFirstFound = true;
						if(j == this.bc.Length) bFirstFound = true;
						j++;
					} while(!bFirstFound);
				}

				// Obtain the calender dates
                LANBEFEN.Timeseries.Utility.PeriodicDate pdObj = this.interval.start.toPeriodicDate(this.interval.frequency);
                LANBEFEN.Timeseries.Utility.CalendarDate dtObj = pdObj.toCalendarDate();
				for(int i=0; i<n; i++)
				{
					// Only positions before endDate are filled. A null endDate stops at once, so
					// nothing is replaced.
					if((endDate == null) || !dtObj.isEarlierThan(endDate)) break;

					// Verify if the current value is not NaN ...
					double ct_value = this.values[i];
					if(double.IsNaN(ct_value))
					{
						// Only weekday gaps are filled. NaNs on Saturday (6) or Sunday (0) are
						// left as they are, while they still do not reset the carried value.
						if((dtObj.dow() != 0) && (dtObj.dow() != 6))
							this.values[i] = t_value;
					}
					else
					{
						// Store the current value
						t_value = ct_value;
					}
					pdObj.advanceOnePeriod();
					dtObj = pdObj.toCalendarDate();
				}
			}

			// Check the comparison values 
			if(this.bc != null)
			{
				// Convert the comparison values to vector
				TimeseriesDataVector dv = this.bc2dv();
				if(dv != null)
				{
					// Replace the NAs with the previous values
					dv.replaceNAs(endDate);
					// Store in original
					this.bc = dv.values;
				}
			}
		}

		/// <summary>
		/// Set the observation start and end dates for this series.
		/// </summary>
		/// <param name="startDate">Beginning observation date</param>
		/// <param name="endDate">End observation date</param>
        public void setDateRange(LANBEFEN.Timeseries.Utility.TimeseriesDate startDate, LANBEFEN.Timeseries.Utility.TimeseriesDate endDate)
		{
			// Do not change anything if there are no values ...
			if((this.values != null) && (this.values.Length > 0))
			{
                LANBEFEN.Timeseries.Utility.Frequency freq = this.interval.frequency;
                LANBEFEN.Timeseries.Utility.TimeseriesDate oldStart = this.interval.start;
                LANBEFEN.Timeseries.Utility.TimeseriesDate oldEnd = this.interval.end;
				int sdOffset = 0;
				int edOffset = 0;
				if(startDate != null)		
				{
					// The offset is counted in periods of the series frequency. A positive value
					// means the new start is later, so leading values are dropped.
					sdOffset = oldStart.offsetOf(startDate, freq);	
				}
                
				if(endDate != null)		
				{
					edOffset = oldEnd.offsetOf(endDate, freq);	
				}

				if((sdOffset != 0) || (edOffset != 0))	
				{
					// One of the dates changed ...
					this.adjustData(sdOffset, edOffset);

					// Adjust the interval start and end dates if necessary
					if(this.values == null)
					{   
						// No values left ...
						this.interval.start = null;
						this.interval.end = null;
					}
					else
					{
						if((startDate != null) && (sdOffset != 0))	this.interval.start = startDate;
						if((endDate != null) && (edOffset != 0))	this.interval.end = endDate;
					}
				}
			}
			else
			{
				// No values yet ...
				if(this.interval != null)
				{
                    LANBEFEN.Timeseries.Utility.Frequency freq = this.interval.frequency;
					if((freq != null) && freq.isValid())
					{
						this.interval.start = startDate;
						this.interval.end = endDate;

						// Size the vector
						int n = this.interval.size();
						this.setSize(n);
					}
				}
			}
		}

		/// <summary>
		/// Determine the values vector size.
		/// </summary>
		/// <param name="n">Size needed</param>
		public void setSize(int n)
		{
			// A size of zero or less leaves the existing values untouched.
			if(n > 0)
			{
				this.values = new double[n];
				for(int i=0; i<n; i++) this.values[i] = double.NaN;
			}
		}

		/// <summary>
		/// Set the end date for this series.
		/// </summary>
		/// <param name="sdOffset">Start date offset of the vector</param>
		/// <param name="edOffset">End date offset of the vector</param>
		private void adjustData(int sdOffset, int edOffset)
		{
			// Obtain the length
			int oldLen = this.values.Length;
			// Offsets are in periods from the old start and old end. A negative start offset adds
			// leading NaN slots. A positive end offset adds trailing slots. For example, with 10
			// values, a start offset of -2 and an end offset of -3 give 10 + 2 - 3 = 9 values: two
			// NaNs, then the old values 0 to 6.
			int newLen = oldLen;

			// Extend or truncate the series
			newLen -= sdOffset;
			newLen += edOffset;

			if(newLen > 0)
			{
				// Extend or truncate
				double[] temp = new double[newLen];

				// New length reached
				int idx = 0;
				int srcIdx = 0;
				int i;

				if(sdOffset < 0)
				{
					// New start date is before the old one
					for(i=0; i>sdOffset; i--)
					{
						if(idx < newLen)
						{
							temp[idx] = double.NaN;
						}
						idx++;
					}
				}
				else if(sdOffset > 0)
				{
					// New start date is after the old one
					srcIdx = sdOffset;
				}

				// Transfer the data
				int maxLen = newLen - idx;
				if(maxLen >= 0)
				{
					for(int j=0; j<maxLen; j++)
					{
						if(srcIdx < oldLen)
						{
							temp[idx] = this.m_values[srcIdx];
							idx++;
							srcIdx++;
						}
						else
						{
							temp[idx] = double.NaN;
							idx++;
						}
					}
				}

				// Keep the transfered values
				this.values = temp;
			}
			else
			{
				// No values left...
				this.values = null;
			}
		}

		/// <summary>
		/// Apply a function to the data vector, processing by value (not by object)
		/// </summary>
		/// <param name="fnName">Function name: "PCH", "DIFF", "ABS", etc.</param>
        public void applyFunction(string fnName, TimeseriesOptions tso)
		{
			// Applying functions does not make sense if we do not have any data ...
			if(this.values == null) return;

			string what = fnName.ToUpper();
			// Matching ignores case for the fixed names. CONVERT and INTERPOLATE pass the original
			// name on, and doConversion matches that name case-sensitively.
			if(what.Equals("PCH"))
			{
				this.doPCH();
			}
			else if(what.Equals("DIFF"))
			{
				this.doDIFF();
			}
			else if(what.Equals("ABS"))
			{
				this.doABS();
			}
			else if(what.Equals("CAGR"))
			{
				this.doCAR();
			}
			else if(what.Equals("DIFFYA"))
			{
				this.doDIFFYA();
			}
			else if(what.Equals("EXP"))
			{
				this.doEXP();
			}
			else if(what.Equals("LOG"))
			{
				this.doLOG();
			}
			else if(what.Equals("DLOG"))
			{
				this.doDLOG();
			}
			else if(what.Equals("DLOGYA"))
			{
				this.doDLOGYA();
			}
			else if(what.Equals("PCHYA"))
			{
				this.doPCHYA();
			}
			else if(what.Equals("SAR"))
			{
				this.doSAR();
			}
			else if(what.Equals("MOVINGAVERAGE"))
			{
                // Options are read only for the functions that need them. tso may be null for the
                // others.
                this.__doMA(tso.nperMA);
			}
			else if(what.Equals("REBASE"))
			{
				if(tso.RecalcRebaseValue)
					tso.RebaseValue = this.__RecalcRebaseValue(tso.RebaseDate1, tso.RebaseDate2);
				
                this.__doRebase(tso.RebaseValue, tso.RebaseFromStart);
			}
			else if(what.StartsWith("CONVERT"))
			{
				this.doConvert(fnName, tso);
			}
			else if(what.StartsWith("INTERPOLATE"))
			{
				this.doDistribution(fnName, tso);
			}
        }

		#region compress/expand daily to weekday
		/// <summary>
		/// Compress a series from daily to weekday, removing the weekend
		/// These procedures do not consider holidays, just weekends
		/// </summary>
		/// <param name="values">Input daily values</param>
		/// <param name="startDate">Start date of the series</param>
		/// <returns>Daily series without the weekends</returns>
        private double[] compressDailyToWeekday(double[] values, LANBEFEN.Timeseries.Utility.TimeseriesDate startDate)
		{
			// By default, retun the input series
			double[] rv = values;

			// Process only if have a start date
			if((values != null) && (startDate != null) && (startDate is LANBEFEN.Timeseries.Utility.CalendarDate))
			{
				int oldLen = values.Length;
                LANBEFEN.Timeseries.Utility.CalendarDate dtObj = (LANBEFEN.Timeseries.Utility.CalendarDate)startDate;

				// The first weekday ...
				int dow = dtObj.dow();

				// Obtain the lenght of the daily series w/o the weekends
				if(oldLen > 0)
				{
					// Count the days without the weekend
					int nLen = 0;
					// idx follows the day of the week, with 0 and 6 as weekend days. The first
					// pass only counts weekdays, so the output array can be sized exactly.
					int idx = dow;
					for(int i=0; i<oldLen; i++)
					{
						// If a weekday, count
						if((idx > 0) && (idx < 6)) nLen++;
						// Next day
						idx++;
						// Check for end of week
						if(idx == 7) idx = 0;
					}

					// Transfer the data to the new vector
					rv = new double[nLen];
					for(int i=0; i<nLen; i++) rv[i] = double.NaN;
					idx = dow;
					int jdx = 0;
					for(int i=0; i<oldLen; i++)
					{
						// If a weekday, count
						if((idx > 0) && (idx < 6))
						{
							if(jdx < nLen)
							{
								rv[jdx] = values[i];
								jdx++;
							}
						}
						// Next day
						idx++;
						// Check for end of week
						if(idx == 7) idx = 0;
					}
				}
			}
			return rv;
		}

		/// <summary>
		/// Expand a weekday series to daily
		/// </summary>
		/// <param name="values">Input values</param>
		/// <param name="startDate">Start date</param>
		/// <param name="originalSize">Original size of the daily series</param>
		/// <returns>Daily output series</returns>
        private double[] expandWeekdayToDaily(double[] values, LANBEFEN.Timeseries.Utility.TimeseriesDate startDate, int originalSize)
		{
			// By default, retun the input series
			double[] rv = values;

			// Process only if have a start date
			if((values != null) && (startDate != null) && (startDate is LANBEFEN.Timeseries.Utility.CalendarDate))
			{
				int oldLen = values.Length;
                LANBEFEN.Timeseries.Utility.CalendarDate dtObj = (LANBEFEN.Timeseries.Utility.CalendarDate)startDate;

				// The first weekday ...
				int dow = dtObj.dow();

				// Build a new vector with the NaNs for the weekends
				if(oldLen > 0)
				{
					// Create the new nev daily series
					rv = new double[originalSize];

					// Restore the missing data
					int origIdx = 0;
					// Weekday values are placed back on days 1 to 5 in order. Weekend days get
					// NaN. The output length is always originalSize, even if values runs out
					// first.
					int idx = dow;
					for(int i=0; i<originalSize; i++)
					{
						// If a weekday, count
						if((idx > 0) && (idx < 6))
						{
							if(origIdx < oldLen)
							{
								rv[i] = values[origIdx];
								origIdx++;
							}
						}
						else
						{
							rv[i] = double.NaN;
						}

						// Next day
						idx++;
						// Check for end of week
						if(idx == 7) idx = 0;
					}
				}
			}
			return rv;
		}
		#endregion

		/// <summary>
		/// Compute the rebasing value given two dates of a series.
		/// </summary>
		/// <param name="RebaseDate1">Start date</param>
		/// <param name="RebaseDate2">End date</param>
        private double __RecalcRebaseValue(LANBEFEN.Timeseries.Utility.TimeseriesDate RebaseDate1, LANBEFEN.Timeseries.Utility.TimeseriesDate RebaseDate2)
		{
			double rv = double.NaN;

			// Ensure that we have some data
			if((this.values != null) && (RebaseDate1 != null) && (this.interval != null) && this.interval.isValid())
			{
				int offset1 = -1;
				int offset2 = -1;

				// Calculate the offset for both dates
				offset1 = this.interval.start.offsetOf(RebaseDate1, this.interval.frequency);
				if(RebaseDate2 == null)
				{	
					// Single date ...
					if((offset1 >= 0) && (offset1 < this.values.Length)) rv = this.values[offset1];
				}
				else
				{
					offset2 = this.interval.start.offsetOf(RebaseDate2, this.interval.frequency);
					// A range returns the mean of the non-NaN values between both offsets
					// inclusive. Positions outside the vector are skipped. An empty or reversed
					// range gives NaN.
					if(offset2 >= offset1)
					{
						int n = 0;
						int i;
						double total = 0.0;

						// Loop between these ranges ...
						for(i=offset1; i<=offset2; i++)
						{
							// Ensure that we are within bounds..
							if((i >= 0) && (i < this.values.Length))
							{
								// Get the value ...
								double t_value = this.values[i];
								if(!double.IsNaN(t_value))
								{
									n++;
									total += t_value;
								}
							}
						}
						if(n > 0)
							rv = total/n;
					}		
				}
			}
			return rv;
		}

		/// <summary>
		/// Rebase the series to a given value.
		/// </summary>
		/// <param name="RebaseValue">Rebase value</param>
		/// <param name="RebaseFromStart">Rebase to start date of the series</param>
        private void __doRebase(double RebaseValue, bool RebaseFromStart)
		{
			if(this.values != null)
			{
				// Rebase the values from the start of the series
				if((RebaseFromStart) && (this.values.Length > 0))
				{
					// Use the first (non-NaN) value as the rebaser
					RebaseValue = this.values[0];
					if(double.IsNaN(RebaseValue) && (this.values.Length > 1))
					{
						int i = 1;
						// Find the first non-NaN value
						bool bFoundValue = false;
						while(!bFoundValue)
						{
							if(double.IsNaN(this.values[i]))
							{
								i++;
								if(i >= this.values.Length)	bFoundValue = true;
							}
							else
							{
								RebaseValue = this.values[i];
								bFoundValue = true;
							}
						}
					}
				}

				// Flag to indicate a NaN rebase value...
				bool bRebaseIsNaN = false;
				if(double.IsNaN(RebaseValue)) bRebaseIsNaN = true;

				// Flag to indicate a rebase by zero. In this case the values are Infinity...
				bool bRebaseByZero = false;
				// A zero base would produce Infinity, so all outputs are set to NaN instead.
				if((!bRebaseIsNaN) && (RebaseValue == 0.0)) bRebaseByZero = true;

				// Rebase the values
				for(int i=0; i<this.values.Length; i++)
				{
					double t_value = this.values[i];
					if(bRebaseIsNaN || bRebaseByZero || double.IsNaN(t_value))
					{
						this.values[i] = double.NaN;
					}
					else
					{
                        // The base maps to 100. For example, a value of 120 over a base of 100
                        // gives 120.
                        this.values[i] = 100*(t_value/RebaseValue);
					}
				}
			}

			// Check the comparison values
			if(this.bc != null)
			{
				TimeseriesDataVector dv = this.bc2dv();
				if(dv != null)
				{
					// The comparison values are rebased with the same base as the main series, not
					// their own first value, so both stay on one scale.
					dv.__doRebase(RebaseValue, false);
					this.bc = dv.values;
				}
			}
		}

		#region moving average
		/// <summary>
		/// Do a moving average. 
		/// </summary>
		/// <param name="nper">Number of values to use in the moving average. 
		/// If 0 or less, nothing is done</param>
		/// <remarks>
		/// Before applying the moving average, if the series is daily, this function
		/// will transform the daily series without the weekends. After applying the moving
		/// average, it will restore the initial series.
		/// 
		/// For the regular frequencies the moving average only takes into account everage values,
		/// and doesnt perform the regular regresion.
		/// For quarterly series it is recommended to use a value grater than 4.
		/// For monthly series it is recommended to use a value grater than 12.
		/// 
		/// Uses the begin comparison values in the calculation of the moving average.
		/// </remarks>
        private void __doMA(int nper)
		{
			if(nper > 0)
			{
				if(this.values != null)
				{
					// If daily data, compress data
					bool bDaily = false;
					int orgNumPeriods = 0;
					if((this.interval != null) && (this.interval.frequency != null))
					{
						bDaily = this.interval.frequency.isDaily();
						if(bDaily)
						{
							// The daily length is kept so the result can be expanded back to the
							// same number of days after the weekday-only average.
							orgNumPeriods = this.values.Length;
							// Compress to weedkdays only
							this.values = this.compressDailyToWeekday(this.values, this.interval.start);
						}
					}
				
					// Continue with the computation ...
					int oldLen = this.values.Length;
					if(oldLen > 0)
					{
						double[] temp = new double[oldLen];	// Buffer the results

						// Null the temp values ...
						int i;
						for(i=0; i<oldLen; i++)
							temp[i] = double.NaN;
					
						// Check each lag ...
						bool bFound = false;
						// startIdx is the first non-NaN value. If every value is NaN it ends at
						// oldLen, and the loop below does nothing.
						int startIdx = 0;
						while(!bFound)
						{
							// Check for a non-null value...
							if(double.IsNaN(this.values[startIdx]))
							{
								startIdx++;
								if(startIdx >= oldLen) bFound = true;
							}
							else
							{
								bFound = true;
							}
						}
					
						// endIdx is the last non-NaN value. Positions after it stay NaN, so
						// trailing gaps are not filled by the average.
						int endIdx = oldLen-1;
						// Check for a non-null value...
						bFound = false;
						while(!bFound)
						{
							// Check for a non-null value...
							if(double.IsNaN(this.values[endIdx]))
							{
								endIdx--;
								if(endIdx <= 0) bFound = true;
							}
							else
							{
								bFound = true;
							}
						}

						int j;
						for(j=startIdx; j<oldLen; j++)
						{
							double sum_val = 0.0;
							int n = 0;

							// Verify the comparison values ...
							int bcLen = 0;
							if(this.bc != null) bcLen = this.bc.Length;
							// An average is only produced once nper values are available. The
							// comparison values count towards this as well. For example, with nper
							// 3, startIdx 0 and no comparison values, j must be at least 2. With
							// two comparison values, j = 0 already qualifies.
							if(((j+bcLen-startIdx) >= nper-1) && (j <= endIdx))
							{
								// Loop for the lags ...
								for(i=0; i<nper; i++)
								{
									// Verify that it is valid ...
									if((j-i) >= 0)
									{
										// Obtain day-offset value...
										double t_value = this.values[j-i];
										if(!double.IsNaN(t_value))
										{
											sum_val += t_value;
											n++;
										}								  
									}
									else
									{
										if(this.bc != null)
										{
											// Verify the begin comparison values...
											int s_beg = this.bc.Length+(j-i);
											if(s_beg >= 0)
											{
												double t_value2 = this.bc[s_beg];
												if(!double.IsNaN(t_value2))
												{
													sum_val += t_value2;
													n++;
												}	
											}
										}
									}
								}
							}
					
							// NaNs inside the window are skipped, so the average is taken over the
							// values present. The divisor n can be smaller than nper.
							if(n > 0) temp[j] = sum_val/n;
						}
					
						// Re-store the values
						this.values = temp;						
					
						// If the series was daily, expand the moving average to the final values
						if(bDaily)
						{
							this.values = this.expandWeekdayToDaily(
								this.values, this.interval.start, orgNumPeriods);
						}
					}

					// Process the comparison series...
					if(this.bc != null)
					{
						TimeseriesDataVector dv = this.bc2dv();
						if(dv != null)
						{
							dv.__doMA(nper);
							this.bc = dv.values;
						}
					}
				}				
			}
		}
		#endregion

		#region Percent change
		/// <summary>
		/// Compute the percentage change between two observations.
		/// </summary>
		/// <param name="v1">First observation values</param>
		/// <param name="v2">Second observation value</param>
		/// <returns>An observation between v1 and v2</returns>
		private double __pch(double v1, double v2)
		{
			double rv = double.NaN;
			// A zero base would divide by zero, so it yields NaN instead of Infinity.
			if((!double.IsNaN(v1)) && (!double.IsNaN(v2)) && (v1 != 0.0))
			{
				rv = 100*((v2-v1)/v1);
				// For a negative base the sign is flipped, so that a rise is still reported as
				// positive. For example, going from -10 to -5 gives 100 * (5 / -10) = -50, which
				// becomes +50.
				if(v1 < 0.0) rv = (-1.0)*rv;
			}
			return rv;
		}

		/// <summary>
		/// Compute the percentage change.
		/// </summary>
		private void doPCH()
		{
			double t_value = double.NaN;
			double c_value = double.NaN;

			if(this.values != null)
			{
				int n = this.values.Length;
				if(n > 1)
				{
					// Compute the values ...
					for(int i = n-1; i >= 1; i--)
					{
						c_value = this.values[i];
						
						t_value = this.values[i-1];
                        this.values[i] = __pch(t_value, c_value);
					}
				}
			
				// Compute the first one using the begin comparison values
				if(n > 0)
				{
					c_value = this.values[0];
					t_value = double.NaN;
					// Without comparison values the first element has no predecessor and stays
					// NaN.
					this.values[0] = double.NaN;
				
					if(this.bc != null)
					{
						int bLen = this.bc.Length;
						if(bLen > 0)
						{
							t_value = this.bc[bLen-1];
						}
						this.values[0] = __pch(t_value, c_value);
					}
				}
			}
			
			// Compute the comparison values series...
			if(this.bc != null)
			{
				TimeseriesDataVector dv = this.bc2dv();
				if(dv != null)
				{
					dv.doPCH();
					this.bc = dv.values;
				}
			}
		}

		#endregion

		#region ABS and DIFF

		/// <summary>
		/// Compute the absolute value of the series
		/// </summary>
		private void doABS()
		{
			if(this.values != null)
			{
				for(int i=0; i<this.values.Length; i++)
				{
					// If not NaN compute absolute value ...
					if(!double.IsNaN(this.values[i]))
						this.values[i] = Math.Abs(this.values[i]);
				}
			}

			// Compute the comparison series...
			if(this.bc != null)
			{
				TimeseriesDataVector dv = this.bc2dv();
				if(dv != null)
				{
					dv.doABS();
					this.bc = dv.values;
				}
			}
		}

		/// <summary>
		/// Compute the difference between two observations.
		/// </summary>
		/// <param name="v1">First observation values</param>
		/// <param name="v2">Second observation value</param>
		/// <returns>A difference between v2 and v1</returns>
		private double __diff(double v1, double v2)
		{
			double rv = double.NaN;
			if((!double.IsNaN(v1)) && (!double.IsNaN(v2)))
			{
				rv = v2-v1;
			}
			return rv;
		}

		/// <summary>
		/// Compute the difference.
		/// </summary>
		private void doDIFF()
		{
			if(this.values != null)
			{
				double t_value = double.NaN;
				double c_value = double.NaN;

				int n = this.values.Length;
				if(n > 1)
				{
					// Compute values ...
					for(int i = n-1; i >= 1; i--)
					{
						c_value = this.values[i];
						
						t_value = this.values[i-1];
						this.values[i] = this.__diff(t_value, c_value);
					}
				}
			
				// Compute the first one using the begin comparison values
				if(n > 0)
				{
					c_value = this.values[0];
					t_value = double.NaN;
					this.values[0] = double.NaN;
				
					if(this.bc != null)
					{
						int bLen = this.bc.Length;
						if(bLen > 0)
						{
							t_value = this.bc[bLen-1];
						}
						this.values[0] = this.__diff(t_value, c_value);
					}
				}
			}
			
			// Compute the comparison values series...
			if(this.bc != null)
			{
				TimeseriesDataVector dv = this.bc2dv();
				if(dv != null)
				{
					dv.doDIFF();
					this.bc = dv.values;
				}
			}
		}

        #endregion

        #region compute of Compounded Annual Rate of Growth CAGR aka CAR
        /// <summary>
        /// Compute the compounded annual rate of growth between two observations.
        /// </summary>
        /// <param name="v1">First observation values</param>
        /// <param name="v2">Second observation value</param>
        /// <returns>A car between v2 and v1</returns>
        private double __car(double v1, double v2, int ppy)
        {
            double rv = double.NaN;
            if ((!double.IsNaN(v1)) && (!double.IsNaN(v2)) && (ppy != 0))
            {
                // The ratio of two consecutive periods is compounded ppy times. For example,
                // quarterly growth from 100 to 101 gives 100 * (1.01^4 - 1), about 4.06. A zero v1
                // is not guarded here.
                rv = 100*(Math.Pow(v2 / v1, ppy*1.0) - 1);
            }
            return rv;
        }

        /// <summary>
        /// Compute the compounded annual rate of growth.
        /// </summary>
        private void doCAR()
        {
            double t_value = double.NaN;
            double c_value = double.NaN;

            if (this.values != null)
            {
                int ppy = this.interval.frequency.periodsPerYear();
                if (ppy == 0) //irregular
                {
                    ppy = ppyIrregular(this.interval.frequency);
                }
                int n = this.values.Length;
                if (n > 1)
                {
                    // Compute values ...
                    for (int i = n - 1; i >= 1; i--)
                    {
                        c_value = this.values[i];

                        t_value = this.values[i - 1];
                        this.values[i] = this.__car(t_value, c_value, ppy);
                    }
                }

                // Compute the first one using the begin comparison values
                if (n > 0)
                {
                    c_value = this.values[0];
                    t_value = double.NaN;
                    this.values[0] = double.NaN;

                    if (this.bc != null)
                    {
                        int bLen = this.bc.Length;
                        if (bLen > 0)
                        {
                            t_value = this.bc[bLen - 1];
                        }
                        this.values[0] = this.__car(t_value, c_value, ppy);
                    }
                }
            }

            // Compute the comparison values series...
            if (this.bc != null)
            {
                TimeseriesDataVector dv = this.bc2dv();
                if (dv != null)
                {
                    dv.doCAR();
                    this.bc = dv.values;
                }
            }
        }

        #endregion

        #region diff YoY
        /// <summary>
        /// Compute the y-o-y difference for irregular series like WEKLY and BIWEEKLY
        /// </summary>
        private void doDIFFYAIrregular()
        {
            // Year-over-year difference for irregular frequencies. It mirrors the percent-change
            // version, using __diff in place of __pch. Exceptions are swallowed in the same way.
            double t_value = double.NaN;
            double c_value = double.NaN;
            try
            {
                if (this.values != null)
                {
                    LANBEFEN.Timeseries.Utility.PeriodicDate endDt = this.interval.end.toPeriodicDate(this.interval.frequency);
                    LANBEFEN.Timeseries.Utility.PeriodicDate startDt = this.interval.start.toPeriodicDate(this.interval.frequency);
                    LANBEFEN.Timeseries.Utility.PeriodicDate bcStartDt = null, dtToQuery;
                    int idx = this.values.Length - 1, ofs, vecBcLen = 0;
                    if (this.bc != null)
                    {
                        vecBcLen = this.bc.Length;
                        bcStartDt = (LANBEFEN.Timeseries.Utility.PeriodicDate)this.bcsd.copy();
                    }
                    while (idx >= 0)
                    {
                        c_value = this.values[idx];
                        dtToQuery = (LANBEFEN.Timeseries.Utility.PeriodicDate)endDt.copy();
                        dtToQuery.retreatOneYear();
                        ofs = startDt.offsetOf(dtToQuery, this.interval.frequency);
                        if (ofs >= 0)
                        {
                            // Values earlier than idx have not been overwritten yet, because
                            // processing runs from the end. values[ofs] therefore still holds the
                            // original level.
                            t_value = this.values[ofs];
                            this.values[idx] = this.__diff(t_value, c_value);
                        }
                        else
                        {
                            if (Math.Abs(ofs) <= vecBcLen) //look in bc
                            {
                                ofs = bcStartDt.offsetOf(dtToQuery, this.interval.frequency);
                                if (0 <= ofs && ofs < vecBcLen)
                                {
                                    t_value = this.bc[ofs];
                                    this.values[idx] = this.__diff(t_value, c_value);
                                }
                                else
                                {
                                    this.values[idx] = Double.NaN;
                                }

                            }
                            else //number is too old
                            {
                                this.values[idx] = double.NaN;
                            }
                        }
                        // endDt is moved back one period per iteration, so it always stays the
                        // date of values[idx] while idx counts down.
                        endDt.retreatOnePeriod();
                        idx--;
                    }
                }
            }//try
            catch(Exception e)
            {
                string me = e.Message;
            }
        }

		/// <summary>
		/// Compute the y-o-y difference.
		/// </summary>
		private void doDIFFYA()
		{
			double t_value = double.NaN;
			double c_value = double.NaN;

			if(this.values != null)
			{
                    //this.values have the original frequency. Must use original interval
                    if (this.interval.frequency.isRegular() || this.interval.frequency.isWeekly())
                    {
                        int ppy = this.interval.frequency.periodsPerYear();
                        // Weekly series have no periodsPerYear, so a fixed 52 weeks is used as the
                        // year-ago lag.
                        if (this.interval.frequency.isWeekly()) ppy = 52;
                        int n = this.values.Length - 1;
                        int j;

                        // Process backwards ...
                        for (j = n; j >= ppy; j--)
                        {
                            c_value = this.values[j];
                            t_value = this.values[j - ppy];
                            this.values[j] = this.__diff(t_value, c_value);
                        }

                        // Compute the first ones using the begin comparison values
                        int k = 1;
                        // When the series is shorter than one year, j starts at Length - 1, not at
                        // ppy - 1, so k is shifted to keep the year-ago alignment. For example,
                        // with 5 values and ppy 12, k starts at 8, so values[4] pairs with bc[bLen
                        // - 8].
                        if (this.values.Length < ppy) k += ppy - this.values.Length;
                        while (j >= 0)
                        {
                            c_value = this.values[j];
                            t_value = double.NaN;
                            this.values[j] = double.NaN;

                            if (this.bc != null)
                            {
                                int bLen = this.bc.Length;
                                if ((bLen - k) >= 0)
                                {
                                    t_value = this.bc[bLen - k];
                                }
                                this.values[j] = this.__diff(t_value, c_value);
                            }
                            j--;
                            k++;
                        }
                    }
                    else
                    {
                        // Nulls everything ...
                        int n = this.values.Length;
                        if (n > 0)
                        {
                            int i;
                            for (i = 0; i < n; i++)
                            {
                                this.values[i] = Double.NaN;
                            }
                        }
                    }
			}

            if (this.bc != null)
            {
                TimeseriesDataVector dv = this.bc2dv();
                if (dv != null)
                {
                    dv.doDIFFYA();
                    this.bc = dv.values;
                }
            }
		}

		#endregion

		#region Exp and Log

		/// <summary>
		/// Compute exponential
		/// </summary>
		private void doEXP()
		{
			if(this.values != null)
			{
				for(int i=0; i<this.values.Length; i++)
				{
					// If not NaN compute exponential ...
					if(!double.IsNaN(this.values[i]))
						this.values[i] = Math.Exp(this.values[i]);
				}
			}

			// Compute the comparison series...
			if(this.bc != null)
			{
				TimeseriesDataVector dv = this.bc2dv();
				if(dv != null)
				{
					dv.doEXP();
					this.bc = dv.values;
				}
			}
		}

		/// <summary>
		/// Compute log
		/// </summary>
		private void doLOG()
		{
			if(this.values != null)
			{
				for(int i=0; i<this.values.Length; i++)
				{
					// If not NaN compute log ...
					if(!double.IsNaN(this.values[i]))
						this.values[i] = Math.Log(this.values[i]);
				}
			}
		
			// Process the log on the comparison values
			if(this.bc != null)
			{
				// The comparison values are logged in place, not through bc2dv. This keeps them in
				// step with the main values for the DLOG and DLOGYA steps that follow.
				for(int i=0; i<this.bc.Length; i++)
				{
					// If not NaN compute log ...
					if(!double.IsNaN(this.bc[i]))
						this.bc[i] = Math.Log(this.bc[i]);
				}
			}
		}

		/// <summary>
		/// Compute Diff of logs
		/// </summary>
		private void doDLOG()
		{
			// The order matters: the logs must be taken before differencing. doDIFF then also
			// differences the comparison values, which are already in logs.
			this.doLOG();
			this.doDIFF();
		}

		/// <summary>
		/// Compute YoY diff of logs
		/// </summary>
		private void doDLOGYA()
		{
			this.doLOG();
			this.doDIFFYA();
		}
		#endregion

		#region PCH YoY
        /// <summary>
        /// Year-over-year percent change for irregular frequencies. It walks from the last value
        /// backwards. For each value it looks up the value one calendar year earlier, either in the
        /// main values or, when that date falls before the start, in the comparison values. Any
        /// exception thrown inside is caught and swallowed, so the values may be left partly
        /// converted.
        /// </summary>
        private void doPCHYAIrregular()
        {
            double t_value = double.NaN;
            double c_value = double.NaN;
            try
            {
                if (this.values != null)
                {
                    LANBEFEN.Timeseries.Utility.PeriodicDate endDt = this.interval.end.toPeriodicDate(this.interval.frequency);
                    LANBEFEN.Timeseries.Utility.PeriodicDate startDt = this.interval.start.toPeriodicDate(this.interval.frequency);
                    LANBEFEN.Timeseries.Utility.PeriodicDate bcStartDt = null, dtToQuery;
                    int idx = this.values.Length - 1, ofs, vecBcLen = 0;
                    if (this.bc != null)
                    {
                        vecBcLen = this.bc.Length;
                        bcStartDt = (LANBEFEN.Timeseries.Utility.PeriodicDate)this.bcsd.copy();
                    }
                    while (idx >= 0)
                    {
                        c_value = this.values[idx];
                        dtToQuery = (LANBEFEN.Timeseries.Utility.PeriodicDate)endDt.copy();
                        dtToQuery.retreatOneYear();
                        ofs = startDt.offsetOf(dtToQuery, this.interval.frequency);
                        if (ofs >= 0)
                        {
                            t_value = this.values[ofs];
                            this.values[idx] = this.__pch(t_value, c_value);
                        }
                        else
                        {
                            // A negative offset means the year-ago date lies before the series
                            // start. Its size must not exceed the comparison length for that date
                            // to fall inside the comparison values at all.
                            if (Math.Abs(ofs) <= vecBcLen) //look in bc
                            {
                                // The offset is recomputed from the comparison start date, because
                                // the offset from the main start is negative and cannot index the
                                // comparison array.
                                ofs = bcStartDt.offsetOf(dtToQuery, this.interval.frequency);
                                if (0 <= ofs && ofs < vecBcLen)
                                {
                                    t_value = this.bc[ofs];
                                    this.values[idx] = this.__pch(t_value, c_value);
                                }
                                else
                                {
                                    this.values[idx] = Double.NaN;
                                }

                            }
                            else //number is too old
                            {
                                this.values[idx] = double.NaN;
                            }
                        }
                        endDt.retreatOnePeriod();
                        idx--;
                    }
                }
            }//try
            catch(Exception e)
            {
                string me = e.Message;
            }
        }


        /// <summary>
		/// Compute the percentage change over a year.
		/// </summary>
		private void doPCHYA()
		{
			double t_value = double.NaN;
			double c_value = double.NaN;

			if(this.values != null)
			{
				
                    if(this.interval.frequency.isRegular() || this.interval.frequency.isWeekly())
                    {
                        int ppy = this.interval.frequency.periodsPerYear();
                        if (this.interval.frequency.isWeekly()) ppy = 52;
                        int n = this.values.Length - 1;
                        int j;
						
                        // Process backwards ...
                        for(j = n; j >= ppy; j--)
                        {
                            c_value = this.values[j];
                            t_value = this.values[j-ppy];
                            this.values[j] = this.__pch(t_value, c_value);
                        }
						
                        // Compute the first ones using the begin comparison values
                        int k = 1;
                        if (this.values.Length < ppy) k += ppy - this.values.Length;
                        while(j >= 0)
                        {
                            c_value = this.values[j];
                            t_value = double.NaN;
                            this.values[j] = double.NaN;
						
                            if(this.bc != null)
                            {
                                int bLen = this.bc.Length;
                                if((bLen-k) >= 0)
                                {
                                    t_value = this.bc[bLen-k];
                                }
                                this.values[j] = this.__pch(t_value, c_value);
                            }
                            j--;
                            k++;
                        }
                    }
                    else
                    {
                        // Nulls everything ...
                        int n = this.values.Length;
                        if (n>0)
                        {
                            int i;
                            for(i=0; i<n; i++)
                            {
                                this.values[i] = Double.NaN;
                            }
                        }
                    }
			}

            //Pave the comparison values
            if (this.bc != null)
            {
                TimeseriesDataVector dv = this.bc2dv();
                if (dv != null)
                {
                    dv.doPCHYA();
                    this.bc = dv.values;
                }
            }
		}

		#endregion

        #region Seasonally Adjusted Annual Rate
        /// <summary>
        /// Number of periods per year in irregular frequency
        /// </summary>
        /// <param name="f">Frequency to be evaluated</param>
        /// <returns>Periods Per Year of the frequency</returns>
        private int ppyIrregular(LANBEFEN.Timeseries.Utility.Frequency f)
        {
            // Only weekly frequencies get a value, 52. Daily and weekday frequencies stay 0. __car
            // and __sar then return NaN for every pair.
            int rv = 0;
            if (f != null && f.isIrregular())
            { 
                if (f.isWeekly())
                {
                    rv = 52;
                }
                else if (f.isDaily())
                {
                }
                else if (f.isWeekDay())
                {
                }
            }
            return rv;
        }

        /// <summary>
        /// Compute the seasonally adjusted na between two observations.
        /// </summary>
        /// <param name="v1">First observation values</param>
        /// <param name="v2">Second observation value</param>
        /// <returns>A sar between v2 and v1</returns>
        private double __sar(double v1, double v2, int ppy)
        {
            double rv = double.NaN;
            if ((!double.IsNaN(v1)) && (!double.IsNaN(v2)) && (ppy != 0))
            {
                // A simple annualised rate, not a compounded one. For example, quarterly growth
                // from 100 to 101 gives 100 * (0.01 * 4) = 4.
                rv = 100*((v2 / v1 - 1) * (ppy*1.0));
            }
            return rv;
        }

        /// <summary>
        /// Compute the seasonally adjusted na.
        /// </summary>
        private void doSAR()
        {
            double t_value = double.NaN;
            double c_value = double.NaN;

            if (this.values != null)
            {
                //periodsPerYear takes only regular frequencies into consideration
                int ppy = this.interval.frequency.periodsPerYear();
                if (ppy == 0) //irregular
                {
                    ppy = ppyIrregular(this.interval.frequency);
                }

                int n = this.values.Length;
                if (n > 1)
                {
                    // Compute values ...
                    for (int i = n - 1; i >= 1; i--)
                    {
                        c_value = this.values[i];

                        t_value = this.values[i - 1];
                        this.values[i] = this.__sar(t_value, c_value, ppy);
                    }
                }

                // Compute the first one using the begin comparison values
                if (n > 0)
                {
                    c_value = this.values[0];
                    t_value = double.NaN;
                    this.values[0] = double.NaN;

                    if (this.bc != null)
                    {
                        int bLen = this.bc.Length;
                        if (bLen > 0)
                        {
                            t_value = this.bc[bLen - 1];
                        }
                        this.values[0] = this.__sar(t_value, c_value, ppy);
                    }
                }
            }

            // Compute the comparison values series...
            if (this.bc != null)
            {
                TimeseriesDataVector dv = this.bc2dv();
                if (dv != null)
                {
                    dv.doSAR();
                    this.bc = dv.values;
                }
            }
        }
        #endregion

        #region conversion and distribution as functions

        /// <summary>
		/// Convert the series to a lower frequency.
		/// </summary>
		/// <param name="fnName">Function name ("Convert...")</param>
		/// <param name="tso">Timeseries options</param>
        private void doConvert(string fnName, TimeseriesOptions tso)
		{
			// Determine if conversion or distribution ...
			LANBEFEN.Timeseries.Utility.Frequency f1 = this.interval.frequency;
			LANBEFEN.Timeseries.Utility.Frequency f2 = tso.interval.frequency;
			if((f1 != null) && (f2 != null))
			{
				// Convert Comparison series to a TimeseriesDataVector object
				// in order to convert them to their new end frequencies before putting
				// the converted frequency Comparison series back in the main variable object
				// NB:  The bc's and cbc's values have been already loaded
				//      and since they have the original frequencies (non-converted),
				//      we have to post-convert them
				TimeseriesDataVector dv1 = null; 
				if (this.bc != null)
				{
					dv1 = this.bc2dv();
				}

				// Equal frequencies skip conversion, but the comparison values still go through
				// the step below.
				if(!f1.isSameFrequency(f2))
				{
					if(f1.isLowerFrequency(f2))
					{
						this.doDistribution(fnName, tso);
					}
					else if(f2.isLowerFrequency(f1))
					{
						this.doConversion(fnName, tso);
					}
				}

				// The comparison values are converted on their own, as a separate vector with the
				// target frequency. The result then replaces bc and bcsd.
				if (this.bc != null && dv1 != null)
				{
					// Construct the arguments ...

					TimeseriesOptions tso_temp = new TimeseriesOptions();
					tso_temp.interval = dv1.interval.copy();
					tso_temp.interval.frequency = tso.interval.frequency.copy();
					dv1.doConvert(fnName, tso_temp);
					this.bc = dv1.values;
					this.bcsd = dv1.interval.start.toPeriodicDate(dv1.interval.frequency);
					
                    // adjust the dates to the correct timeperiod
                    // but only do this where the conversion takes place
					try
					{
						LANBEFEN.Timeseries.Utility.TimeseriesDate sd = this.interval.start;	// Get the current start value
						
                        // The converted comparison vector is cut to end one period before the main
                        // series start, so the two do not overlap.
                        LANBEFEN.Timeseries.Utility.PeriodicDate work = sd.toPeriodicDate(this.interval.frequency);
                        work.advancePeriods(-1);
                        LANBEFEN.Timeseries.Utility.CalendarDate cd1 = work.toCalendarDate();
                        dv1.setDateRange(dv1.interval.start, cd1);

						this.bc = dv1.values;												// Recovered the dates for the comparison values
					}
					catch
					{
						// Dates not available for comparison values...
					}
				}
			}
		}

		/// <summary>
		/// Convert to a lower frequency
		/// </summary>
		/// <param name="fnName">Function name: ConvertX, where X=First, Last, etc.</param>
		/// <param name="tso">Temporal data conversion options</param>
        private void doConversion(string fnName, TimeseriesOptions tso)
        {
            LANBEFEN.Analytics.FrequencyConversion fc = new LANBEFEN.Analytics.FrequencyConversion();

            // Determine the conversion method ...
            switch(fnName)
            {
                case "ConvertFirst":
                    fc.method = LANBEFEN.Analytics.FrequencyConversion.ConversionMethod.First;
                break;
                case "ConvertLast":
                    fc.method = LANBEFEN.Analytics.FrequencyConversion.ConversionMethod.Last;
                break;
                case "ConvertAverage":
                    fc.method = LANBEFEN.Analytics.FrequencyConversion.ConversionMethod.Average;
                break;
                case "ConvertMaximum":
                    fc.method = LANBEFEN.Analytics.FrequencyConversion.ConversionMethod.Maximum;
                break;
                case "ConvertMinimum":
                    fc.method = LANBEFEN.Analytics.FrequencyConversion.ConversionMethod.Minimum;
                break;
                case "ConvertRange":
                    fc.method = LANBEFEN.Analytics.FrequencyConversion.ConversionMethod.Range;
                break;
                case "ConvertSpread":
                    fc.method = LANBEFEN.Analytics.FrequencyConversion.ConversionMethod.Spread;
                break;
                case "ConvertTotal":
                    fc.method = LANBEFEN.Analytics.FrequencyConversion.ConversionMethod.Total;
                break;
                case "InterpolateSpline":
                    fc.interpolation = LANBEFEN.Analytics.FrequencyConversion.InterpolationMethod.Spline;
                break;
                case "InterpolateProrate":
                    fc.interpolation = LANBEFEN.Analytics.FrequencyConversion.InterpolationMethod.Prorate;
                break;
                case "InterpolateLinear":
                    fc.interpolation = LANBEFEN.Analytics.FrequencyConversion.InterpolationMethod.Linear;
                break;
                case "InterpolateGeometric":
                    fc.interpolation = LANBEFEN.Analytics.FrequencyConversion.InterpolationMethod.Geometric;
                break;
                case "InterpolateRepeat":
                    fc.interpolation = LANBEFEN.Analytics.FrequencyConversion.InterpolationMethod.Repeat;
                break;
                default:
                    fc.method = LANBEFEN.Analytics.FrequencyConversion.ConversionMethod.Unspecified;
                break;
            }

            // Set the source values ...
            fc.source.interval = this.interval.copy();
            fc.source.values = this.values;

            // If comparison values exist at the moment of computing the conversion,
            // they must be concatenated at the beginning of the source
            // to produce correct conversions operations using the comparison values
            if (this.bc != null)
            {
                // Comparison values are placed before the main values, and the source start is
                // moved to bcsd. The converter then sees one continuous series.
                int bcLen = this.bc.Length;
                if (bcLen >0)
                {
                    int i = 0;
                    double[] aux = new double[bcLen + this.values.Length];
                    for (i = 0; i < bcLen; i++)
                    {
                        aux[i] = this.bc[i];
                    }
                    for (i = 0; i < this.values.Length; i++)
                    {
                        aux[i+bcLen] = this.values[i];
                    }
                    fc.source.values = aux;
                    fc.source.interval.start = this.bcsd.copy();
                    fc.source.interval.start = fc.source.interval.start.toCalendarDate();
                }
            }

            fc.target.interval = tso.interval.copy();
            // Change the target interval start to obtain one more point ...
            fc.target.interval.start = this.interval.start.copy();
            if (bcsd != null)
            {
                // The target also starts at bcsd when comparison values exist. The converted
                // result therefore covers the comparison span as well.
                fc.target.interval.start = this.bcsd.copy();
                fc.target.interval.start = fc.target.interval.start.toCalendarDate();
            }
            fc.target.interval.end = this.interval.end.copy();

            // Weekly and biweekly targets need their own date adjustment
            if (fc.target.interval.frequency.isWeekly() || fc.target.interval.frequency.isBiWeekly())
            {
                fc.target.interval.adjustWeeklyDates();
            }
            else
            {
                fc.target.interval.adjustDates();
            }
            

			// Perform the conversion ...
			fc.convert();

            this.interval = fc.target.interval;
            this.values = fc.target.values;

			// If the target interval sills uses the ndate specification ...
			if(tso.interval.start is LANBEFEN.Timeseries.Utility.NumberOfPeriodsDate)
			{
				int targetNum = ((LANBEFEN.Timeseries.Utility.NumberOfPeriodsDate)tso.interval.start).numberOfPeriods;
				int intvlNum = this.interval.size();
				if(targetNum != intvlNum)
				{
					// Must re-adjust the vector ...
					LANBEFEN.Timeseries.Utility.TimeseriesDate ed = this.interval.end;
					LANBEFEN.Timeseries.Utility.PeriodicDate work = ed.toPeriodicDate(this.interval.frequency);
					work.advancePeriods(-(targetNum - 1));
					LANBEFEN.Timeseries.Utility.CalendarDate sd = work.toCalendarDate();

					// Adjust the vector ...
					this.setDateRange(sd, ed);
				}
			}
		}

		/// <summary>
		/// Distribute a series to a higher frequency.
		/// </summary>
		/// <param name="fnName">Function name ("Convert...")</param>
		/// <param name="tso">Timeseries options</param>
        private void doDistribution(string fnName, TimeseriesOptions tso)
        {
            this.doConversion(fnName, tso);
        }

        #endregion

        #region Truncate
        /// <summary>
        /// Truncate a vector given a maximum number of observations
        /// </summary>
        /// <param name="maxObservations">Maximum number of observations</param>
        /// <returns>True if successful, false otherwise</returns>
        public bool truncate(ulong maxObservations)
        {
            bool rv = false;

            // Do not truncate if we do not have enough data .. .
            if ((this.values != null) && (this.values.Length > (int)maxObservations))
            {
                // Compute the number of intervals to cut...
                int nObs = this.values.Length - (int)maxObservations;
                LANBEFEN.Timeseries.Utility.PeriodicDate work;

                // Transfer data ...
                double[] newValues = new double[maxObservations];
                for (int i = 0; i < (int)maxObservations; i++)
                {
                    newValues[i] = this.values[i];
                }

                // Assign values...
                this.values = newValues;

                // Set the interval ...
                if (this.reversed)
                {
                    // For reversed data the kept values are the latest ones, so the start moves
                    // forward by the number of values removed, not the end back.
                    work = this.interval.start.toPeriodicDate(this.interval.frequency);
                    work.advancePeriods(nObs);
                    this.interval.start = work.toCalendarDate();
                }
                else
                {
                    // The new end is found from whichever known date is nearer. Both ways give
                    // start + maxObservations - 1 periods.
                    if (nObs <= (int)maxObservations)
                    {
                        work = this.interval.end.toPeriodicDate(this.interval.frequency);
                        work.advancePeriods(-nObs);
                    }
                    else
                    {
                        work = this.interval.start.toPeriodicDate(this.interval.frequency);
                        work.advancePeriods((int)(maxObservations) - 1);
                    }
                    this.interval.end = work.toCalendarDate();
                }
                rv = true;
            }
            return rv;
        }

        #endregion

        /// <summary>
        /// Distribute the series to a higher frequency
        /// </summary>
        /// <param name="freq">Target frequency</param>
        public void distributeTo(LANBEFEN.Timeseries.Utility.Frequency freq)
        {
            try
            {
                // Handle a null interval ...
                if ((this.interval == null) || (!this.interval.isValid()))
                {
                    // Without a valid interval, the result is a single NaN value dated today in
                    // the target frequency.
                    LANBEFEN.Timeseries.Utility.CalendarDate sd = new LANBEFEN.Timeseries.Utility.CalendarDate();
                    sd.fromDateTime(DateTime.Now);
                    LANBEFEN.Timeseries.Utility.CalendarDate ed = new LANBEFEN.Timeseries.Utility.CalendarDate();
                    ed.fromDateTime(DateTime.Now);
                    this.interval = new LANBEFEN.Timeseries.Utility.Interval(freq.copy(), sd, ed);
                    this.values = new double[1];
                    this.values[0] = double.NaN;
                }
                else
                {
                    if (this.interval.frequency.isLowerFrequency(freq))
                    {
                        if (this.interval.frequency.isRegular())
                        {
                            if (freq.isRegular())
                            {
                                //Regular frequency distribution
                                // Distribute from one regular to another.
                                // Compute the frequency of the target							
                                int sourcePPY = this.interval.frequency.periodsPerYear();
                                int destPPY = freq.periodsPerYear();
                                // Integer division assumes destPPY is a multiple of sourcePPY. For
                                // example, quarterly to monthly gives mul 3, so values land at 0,
                                // 3, 6 and so on, with NaN between them.
                                int mul = destPPY / sourcePPY;
                                // Create the new vector ...
                                int n1 = this.values.Length;
                                int n2 = n1 * mul;
                                double[] temp = new double[n2];

                                // Null the temp values ...
                                int i;
                                for (i = 0; i < n2; i++)
                                    temp[i] = double.NaN;

                                // Distribute the values ...
                                int idx = 0;
                                for (i = 0; i < n1; i++)
                                {
                                    temp[idx] = this.values[i];
                                    idx += mul;
                                }
                                this.values = temp;

                                // Update the interval ...
                                this.interval.newFrequency(freq);
                            }
                            else if (freq.isDaily())
                            {
                                //Regular frequency distribution to daily
                                LANBEFEN.Timeseries.Utility.CalendarDate sd = this.interval.start.toCalendarDate();
                                LANBEFEN.Timeseries.Utility.CalendarDate ed = this.interval.end.toCalendarDate();
                                TimeSpan delta = LANBEFEN.Timeseries.Utility.CalendarDate.span(sd, ed);
                                int destSize = delta.Days + 1;
                                double[] temp = new double[destSize];
                                for (int i = 0; i < destSize; i++) temp[i] = double.NaN;
                                int oldLen = this.values.Length;
                                LANBEFEN.Timeseries.Utility.PeriodicDate pd = sd.toPeriodicDate(this.interval.frequency);
                                for (int i = 0; i < oldLen; i++)
                                {
                                    LANBEFEN.Timeseries.Utility.CalendarDate dt = pd.toCalendarDate();
                                    // Each period's value is placed on its calendar day, counted
                                    // from the start date. Days between periods stay NaN.
                                    int j = LANBEFEN.Timeseries.Utility.CalendarDate.span(sd, dt).Days;
                                    if (j < destSize) temp[j] = this.values[i];
                                    pd.advanceOnePeriod();
                                }
                                this.values = temp;
                                this.interval.newFrequency(freq);
                            }
                            else if (freq.isWeekDay())
                            {
                                //Regular frequency distr to weekday
                            }
                            else if (freq.isWeekly())
                            {
                                // Regular frequency distribution to weekly
                            }
                        }
                        else if (this.interval.frequency.isWeekly())
                        {
                            if (freq.isDaily())
                            {
                                //Weekly frequency distribution to daily
                                //input weekly series is moved to daily sunday of the week (dow=0)
                                int originalSize = this.values.Length;
                                //add 6 extra days to create outputSeries length of 7 times the input length (weekly pad distribution)
                                int newSize = originalSize * 7;      
                                // Each week takes 7 daily slots, but the last week keeps only its
                                // first day. For example, 3 weeks give 3 * 7 - 6 = 15 days.
                                newSize -= 6; //last week is incomplete, do not pad with extra NaNs week days
                                double[] temp = new double[newSize];  //output series
                                //set the new series to NaN for the moment
                                for (int i = 0; i < newSize; i++) 
                                {
                                    temp[i] = double.NaN;
                                }
                                //store each weekly value at the beggining of a new daily container (weekly pad distribution)
                                for (int i = 0; i < originalSize; i++)
                                {
                                    temp[i * 7] = this.values[i];
                                }
                                this.values = temp;
                                this.interval.newFrequency(freq);

                            }
                            else if (freq.isWeekDay())
                            {
                                //Weekly frequency distribution to weekday
                                //input weekly series is moved to daily monday of the week (dow=1)
                                int originalSize = this.values.Length;
                                //add 4 extra week days to create outputSeries length of 5 times the input length (weekly pad distribution)
                                int newSize = originalSize * 5;      
                                // Each week takes 5 weekday slots, but the last week keeps only
                                // its first slot. For example, 3 weeks give 3 * 5 - 4 = 11.
                                newSize -= 4; //exclude 4 extra week days created by the pad distribution of the last week.
                                double[] temp = new double[newSize];  //output series
                                //set the new series to NaN for the moment
                                for (int i = 0; i < newSize; i++) 
                                {
                                    temp[i] = double.NaN;
                                }
                                //store each weekly value at the beggining of each new container (weekly pad distribution)
                                for (int i = 0; i < originalSize; i++)
                                {
                                    temp[i * 5] = this.values[i];
                                }                               
                                this.values = temp;
                                this.interval.newFrequency(freq);
                            }
                        }
                        else if (this.interval.frequency.isWeekDay())
                        {
                            if (freq.isDaily())
                            {
                                // Weekday frequency distribution to daily
                                LANBEFEN.Timeseries.Utility.CalendarDate cd = this.interval.start.toCalendarDate();
                                int oldLen = this.values.Length;
                                this.interval.newFrequency(freq);
                                int newLen = this.interval.size();
                                double[] temp = new double[newLen];
                                for (int i = 0; i < newLen; i++)
                                    temp[i] = double.NaN;
                                int j = 0;
                                for (int i = 0; i < oldLen; i++)
                                {
                                    // If current day is Saturday, advance two
                                    int dayNumber = cd.dow();
                                    // Weekday values skip over weekend days in the daily array. j
                                    // advances by 2 on Saturday and by 1 on Sunday, so they line
                                    // up with their calendar day.
                                    if (dayNumber == 6)
                                    {
                                        cd.advance(2);
                                        j += 2;
                                    }
                                    else if (dayNumber == 0)
                                    {
                                        cd.advance(1);
                                        j++;
                                    }
                                    if (j < newLen) temp[j] = this.values[i];
                                    // Bump ...
                                    j++;
                                    cd.advance(1);
                                }
                                this.values = temp;
                            }
                        }
                    }
                }
            }
            catch
            {
                // Just in case ...
            }
        }
        #region statistics

        /// <summary>
        /// Return the average value in the vector
        /// </summary>
        /// <returns></returns>
        public double average()
        {
            double sum = 0.0;
            double rv = double.NaN;
            double t_value = double.NaN;
            if (this.values != null)
            {
                int n = 0;
                for (int i = 0; i < this.values.Length; i++)
                {
                    t_value = this.values[i];
                    if (!double.IsNaN(t_value))
                    {
                        n++;
                        sum += t_value;
                    }
                }
                if (n > 0)
                    rv = sum / n;
            }
            return rv;
        }

        /// <summary>
        /// Return the first non-null value in the vector
        /// </summary>
        /// <returns></returns>
        public double first()
        {
            double rv = double.NaN;
            if (this.values != null)
            {
                double t_value = double.NaN;
                for (int i = 0; i < this.values.Length; i++)
                {
                    t_value = this.values[i];
                    if (!double.IsNaN(t_value))
                    {
                        rv = t_value;
                        break;
                    }
                }
            }
            return rv;
        }

        /// <summary>
        /// Return the last non-null value in the vector
        /// </summary>
        /// <returns></returns>
        public double last()
        {
            double rv = double.NaN;
            if (this.values != null)
            {
                double t_value = double.NaN;
                for (int i = this.values.Length - 1; i >= 0; i--)
                {
                    t_value = this.values[i];
                    if (!double.IsNaN(t_value))
                    {
                        rv = t_value;
                        break;
                    }
                }
            }
            return rv;
        }

        /// <summary>
        /// Return the maximum value in the vector
        /// </summary>
        /// <returns></returns>
        public double maximum()
        {
            double rv = double.NaN;
            if (this.values != null)
            {
                double t_value = double.NaN;
                for (int i = 0; i < this.values.Length; i++)
                {
                    t_value = this.values[i];
                    if (!double.IsNaN(t_value))
                    {
                        if (double.IsNaN(rv))
                            rv = t_value;
                        else
                        {
                            if (t_value > rv)
                                rv = t_value;
                        }
                    }
                }
            }
            return rv;
        }

        /// <summary>
        /// Return the minimum non-null value in the vector
        /// </summary>
        /// <returns></returns>
        public double minimum()
        {
            double rv = double.NaN;
            if (this.values != null)
            {
                double t_value = double.NaN;
                for (int i = 0; i < this.values.Length; i++)
                {
                    t_value = this.values[i];
                    if (!double.IsNaN(t_value))
                    {
                        if (double.IsNaN(rv))
                            rv = t_value;
                        else
                        {
                            if (t_value < rv)
                                rv = t_value;
                        }
                    }
                }
            }
            return rv;
        }

        /// <summary>
        /// Return the range of values (the max-min) in the vector
        /// </summary>
        /// <returns></returns>
        public double range()
        {
            double rv = double.NaN;
            double min = double.NaN;
            double max = double.NaN;
            if (this.values != null)
            {
                double t_value = double.NaN;
                for (int i = 0; i < this.values.Length; i++)
                {
                    t_value = this.values[i];
                    if (!double.IsNaN(t_value))
                    {
                        if (double.IsNaN(min))
                            min = t_value;
                        else
                        {
                            if (t_value < min)
                                min = t_value;
                        }
                        if (double.IsNaN(max))
                            max = t_value;
                        else
                        {
                            if (t_value > max)
                                max = t_value;
                        }
                    }
                }
                if ((!double.IsNaN(max)) && (!double.IsNaN(min)))
                {
                    rv = max - min;
                }
            }
            return rv;
        }

        /// <summary>
        /// Return the standard deviation of the values in the vector
        /// </summary>
        /// <returns></returns>
        public double spread()
        {
            double rv = double.NaN;
            int n = 0;
            double sum_x = 0.0;
            double sum_xx = 0.0;
            if (this.values != null)
            {
                double t_value = double.NaN;
                for (int i = 0; i < this.values.Length; i++)
                {
                    t_value = this.values[i];
                    if (!double.IsNaN(t_value))
                    {
                        n++;
                        sum_x += t_value;
                        sum_xx += (t_value * t_value);
                    }
                }
                // Sample standard deviation with an n - 1 divisor. At least three values are
                // required.
                if (n > 2)
                {
                    rv = Math.Sqrt((sum_xx - sum_x * sum_x / n) / (n - 1));
                }
            }
            return rv;
        }

        /// <summary>
        /// Return the total of the values in the vector
        /// </summary>
        /// <returns></returns>
        public double total(bool bNA)
        {
            double rv = double.NaN;
            if (this.values != null)
            {
                double t_value = double.NaN;
                for (int i = 0; i < this.values.Length; i++)
                {
                    t_value = this.values[i];
                    if (!double.IsNaN(t_value))
                    {
                        if (double.IsNaN(rv))
                            rv = t_value;
                        else
                        {
                            rv += t_value;
                        }
                    }
                    else
                    {
                        // If arg = true, and a value was NaN, do not compute the total
                        if (bNA) { rv = double.NaN; break; }
                    }
                }
            }
            return rv;
        }

        /// <summary>
        /// Return the total of the values in the vector, ignoring null values.
        /// Provided for convenience
        /// </summary>
        /// <returns></returns>
        public double total()
        {
            return total(false);
        }
        #endregion

        #region account manipulation
        /// <summary>
        /// Prepend a double vector to this series.
        /// </summary>
        /// <param name="pre">Vector to appear before the current values</param>
        public void prepend(double[] pre)
        {
            if ((this.values != null) && (pre != null))
            {
                int preLen = pre.Length;
                int valLen = this.values.Length;

                if (preLen > 0)
                {
                    double[] temp = new double[preLen + valLen];
                    for (int i = 0; i < preLen; i++)
                    {
                        temp[i] = pre[i];
                    }
                    for (int i = 0; i < valLen; i++)
                    {
                        temp[preLen + i] = this.values[i];
                    }
                    this.values = temp;

                    // Update the interval
                    if (this.interval != null)
                    {
                        LANBEFEN.Timeseries.Utility.TimeseriesDate sd = this.interval.start;
                        if (sd != null)
                        {
                            if (sd is LANBEFEN.Timeseries.Utility.CalendarDate)
                            {
                                LANBEFEN.Timeseries.Utility.CalendarDate dt = (LANBEFEN.Timeseries.Utility.CalendarDate)sd;
                                LANBEFEN.Timeseries.Utility.PeriodicDate pr = dt.toPeriodicDate(this.interval.frequency);
                                // Prepending n values moves the start back n periods.
                                pr.advancePeriods(-preLen);
                                dt = pr.toCalendarDate();
                                this.interval.start = dt;
                            }
                            else if (sd is LANBEFEN.Timeseries.Utility.PeriodicDate)
                            {
                                LANBEFEN.Timeseries.Utility.PeriodicDate pr = (LANBEFEN.Timeseries.Utility.PeriodicDate)sd;
                                // A PeriodicDate start is moved in place, so the object held by
                                // the interval is changed as well.
                                pr.advancePeriods(-preLen);
                                this.interval.start = pr;
                            }
                        }
                    }
                }
            }
        }
        #endregion

        #region rebase (public access)
        /// <summary>
        /// Rebase the series to a given value
        /// </summary>
        /// <param name="rebase_value">Value to rebase</param>
        public void Rebase(double rebase_value)
        {
            this.__doRebase(rebase_value, false);
        }

        /// <summary>
        /// Rebase the series to the start of a date range
        /// </summary>
        /// <param name="date"></param>
        public void RebaseAt(LANBEFEN.Timeseries.Utility.TimeseriesDate date, LANBEFEN.Timeseries.Utility.TimeseriesDate endDate)
        {
            if (this.values != null)
            {
                if (date != null)
                {
                    double rebaseValue = double.NaN;
                    rebaseValue = this.__RecalcRebaseValue(date, endDate);
                    this.__doRebase(rebaseValue, false);
                }
                else
                {
                    // A null date rebases to the first non-NaN value of the series.
                    this.__doRebase(double.NaN, true);
                }
            }
        }

        /// <summary>
        /// Rebase the series to a given date
        /// </summary>
        /// <param name="date"></param>
        public void RebaseAt(LANBEFEN.Timeseries.Utility.TimeseriesDate date)
        {
            if (this.values != null)
            {
                if (date != null)
                {
                    double rebaseValue = double.NaN;
                    rebaseValue = this.__RecalcRebaseValue(date, null);
                    this.__doRebase(rebaseValue, false);
                }
                else  // Use the first data in the vector
                {
                    this.__doRebase(double.NaN, true);
                }
            }
        }

        /// <summary>
        /// Get a double value corresponding to the averaged date range
        /// </summary>
        /// <param name="sd">Start date</param>
        /// <param name="ed">End date</param>
        /// <returns>The averaged value correpsonding to the date range. Returns
        /// NaN if a bad date range was passed</returns>
        public double GetRebaseValue(LANBEFEN.Timeseries.Utility.TimeseriesDate sd,
            LANBEFEN.Timeseries.Utility.TimeseriesDate ed)
        {
            double rv = double.NaN;
            if ((sd != null) && (ed != null))
            {
                rv = this.__RecalcRebaseValue(sd, ed);
            }
            return rv;
        }

        /// <summary>
        /// Compute the rebase value. The frequency of the argument
        /// must be lower than or equal to the series frequency.
        /// </summary>
        /// <param name="pd">Date to use as the rebase value</param>
        /// <returns>The value in the series corresponding to the date</returns>
        public double GetRebaseValue(LANBEFEN.Timeseries.Utility.PeriodicDate pd)
        {
            // Vars go here
            double rebaseValue = double.NaN;

            if (pd != null)
            {
                LANBEFEN.Timeseries.Utility.Frequency freqn = pd.frequency;
                LANBEFEN.Timeseries.Utility.Frequency freqv = this.interval.frequency;

                // See if the frequencies are the same...
                if (freqn.isSameFrequency(freqv))
                {
                    rebaseValue = this.__RecalcRebaseValue(pd, null);
                }
                else
                {
                    if (freqn.isLowerFrequency(freqv))
                    {
                        // Convert to calendar date ...
                        LANBEFEN.Timeseries.Utility.PeriodicDate pdObj = (LANBEFEN.Timeseries.Utility.PeriodicDate)pd.copy();
                        LANBEFEN.Timeseries.Utility.CalendarDate tmpObj = pdObj.toCalendarDate();
                        // A lower-frequency date is widened to the span of series periods it
                        // covers. For example, a year on a monthly series averages January to
                        // December: the start of the next year, moved back one month.
                        LANBEFEN.Timeseries.Utility.PeriodicDate sd = new LANBEFEN.Timeseries.Utility.PeriodicDate(freqv, tmpObj);
                        pdObj.advanceOnePeriod();
                        tmpObj = pdObj.toCalendarDate();
                        LANBEFEN.Timeseries.Utility.PeriodicDate ed = new LANBEFEN.Timeseries.Utility.PeriodicDate(freqv, tmpObj);
                        ed.retreatOnePeriod();

                        // Average the values in the range ...
                        rebaseValue = this.__RecalcRebaseValue(sd, ed);
                    }
                }
            }
            return rebaseValue;
        }

        /// <summary>
        /// Rebase the series to the given periodic date. The periodic date
        /// must have a lower or equal frequency as the frequency of the
        /// TimeseriesDataVector
        /// </summary>
        /// <param name="pd">Periodic date corresponding to the rebase date</param>
        public void RebaseAt(LANBEFEN.Timeseries.Utility.PeriodicDate pd)
        {
            if ((this.values != null) && (pd != null))
            {
                double rebaseValue = double.NaN;
                rebaseValue = this.GetRebaseValue(pd);
                // A NaN rebase value leaves the series untouched, unlike Rebase and the other
                // RebaseAt overloads.
                if (!double.IsNaN(rebaseValue))
                {
                    this.__doRebase(rebaseValue, false);
                }
            }
        }
        #endregion

        #region math

        /// <summary>
		/// Compute a weighted index
		/// </summary>
		/// <param name="weight">Weight to use in computing the addition</param>
		/// <param name="dv">Vector to add to the currect values</param>
		public void addWeightedVector(TimeseriesDataVector dv, double weight)
		{
			// Only a positive, non-NaN weight is applied. Otherwise the call does nothing.
			if(!double.IsNaN(weight) && (dv != null) && (dv.values != null) && (weight > 0))
			{
				if(this.values != null)
				{
                    int thisLen = this.values.Length;
					int dvLen = dv.values.Length;
					for(int i=0; i<thisLen; i++)
					{
						if(!double.IsNaN(this.values[i]))
						{
							// Where the added vector is NaN, the result becomes NaN. Values past
							// the end of dv, and values already NaN, are left unchanged.
							if((i < dvLen) && double.IsNaN(dv.values[i]))
							{
								this.values[i] = double.NaN;
							}
							else if(i < dvLen)
							{
								this.values[i] += weight*dv.values[i];
							}
						}
					}
				}
			}
		}

		/// <summary>
		/// Return the value at a given date (or double.NaN if no data)
		/// </summary>
		/// <param name="date">Date to seek a value at</param>
		/// <returns>Value found at date. Returns NaN if the date was out of range or
		/// data was not available at that period</returns>
        public double ValueAt(LANBEFEN.Timeseries.Utility.TimeseriesDate date)
		{
			double rv = double.NaN;
			if((this.interval != null) && (this.interval.start != null) && (this.interval.frequency != null) && 
				(this.values != null))
			{
				// An out-of-range date gives NaN, not an exception.
				int offset = this.interval.start.offsetOf(date, this.interval.frequency);
				if((offset >= 0) && (offset < this.values.Length)) rv = this.values[offset];
			}
			return rv;
		}
        #endregion

        #region trim
        /// <summary>
        /// Remove leading NaNs
        /// </summary>
        public void LTrim()
        {
            if (this.values != null)
            {
                int i = 0;
                int valLen = this.values.Length;
                if (valLen > 0)
                {
                    // An all-NaN vector makes i equal the length. setDateRange then ends with no
                    // values and null dates.
                    while ((i < valLen) && (double.IsNaN(this.values[i]))) { ++i; }
                    if (i > 0)
                    {
                        // The start and end are cast to CalendarDate, so the interval dates must
                        // be calendar dates here.
                        LANBEFEN.Timeseries.Utility.CalendarDate sd = (LANBEFEN.Timeseries.Utility.CalendarDate)this.interval.start;
                        LANBEFEN.Timeseries.Utility.CalendarDate ed = (LANBEFEN.Timeseries.Utility.CalendarDate)this.interval.end;
                        if (i > 0)
                        {
                            LANBEFEN.Timeseries.Utility.PeriodicDate pr = sd.toPeriodicDate(this.interval.frequency);
                            pr.advancePeriods(i);
                            sd = pr.toCalendarDate();
                        }
                        this.setDateRange(sd, ed);
                    }
                }
            }
        }

        /// <summary>
        /// Remove trailing NaNs
        /// </summary>
        public void RTrim()
        {
            if (this.values != null)
            {
                int i = 0;
                int valLen = this.values.Length;
                if (valLen > 0)
                {
                    while ((i < valLen) && (double.IsNaN(this.values[valLen - i - 1]))) { ++i; }
                    if (i > 0)
                    {
                        LANBEFEN.Timeseries.Utility.CalendarDate sd = (LANBEFEN.Timeseries.Utility.CalendarDate)this.interval.start;
                        LANBEFEN.Timeseries.Utility.CalendarDate ed = (LANBEFEN.Timeseries.Utility.CalendarDate)this.interval.end;
                        if (i > 0)
                        {
                            LANBEFEN.Timeseries.Utility.PeriodicDate pr = ed.toPeriodicDate(this.interval.frequency);
                            pr.advancePeriods(-i);
                            ed = pr.toCalendarDate();
                        }
                        this.setDateRange(sd, ed);
                    }
                }
            }
        }

        /// <summary>
        /// Remove leading and trailing NaNs
        /// </summary>
        public void Trim()
        {
            if (this.values != null)
            {
                int i = 0;
                int valLen = this.values.Length;
                if (valLen > 0)
                {
                    while ((i < valLen) && (double.IsNaN(this.values[i]))) { ++i; }
                    int j = 0;
                    // i and j are counted separately over the original values, so leading and
                    // trailing NaNs are both dropped in one setDateRange call.
                    while ((j < valLen) && (double.IsNaN(this.values[valLen - j - 1]))) { ++j; }

                    // Remove the term that arrived first
                    if ((i > 0) || (j > 0))
                    {
                        LANBEFEN.Timeseries.Utility.CalendarDate sd = (LANBEFEN.Timeseries.Utility.CalendarDate)this.interval.start;
                        LANBEFEN.Timeseries.Utility.CalendarDate ed = (LANBEFEN.Timeseries.Utility.CalendarDate)this.interval.end;
                        if (i > 0)
                        {
                            LANBEFEN.Timeseries.Utility.PeriodicDate pr = sd.toPeriodicDate(this.interval.frequency);
                            pr.advancePeriods(i);
                            sd = pr.toCalendarDate();
                        }
                        if (j > 0)
                        {
                            LANBEFEN.Timeseries.Utility.PeriodicDate pr = ed.toPeriodicDate(this.interval.frequency);
                            pr.advancePeriods(-j);
                            ed = pr.toCalendarDate();
                        }
                        this.setDateRange(sd, ed);
                    }
                }
            }
        }
        #endregion

        /// <summary>
        /// Clone this instance
        /// </summary>
        /// <returns>Clone</returns>
        public object Clone()
        {
            TimeseriesDataVector tdv = new TimeseriesDataVector();
            // Values and comparison values are copied element by element, so the clone does not
            // share arrays with this instance. The reversed flag is not carried over.
            if (this.interval != null) tdv.interval = this.interval.copy();
            int valLen = this.size();
            if (valLen > 0)
            {
                double[] aux = new double[valLen];
                for (int i = 0; i < valLen; i++)
                {
                    aux[i] = this.values[i];
                }
                tdv.values = aux;
            }
            if (this.bc != null)
            {
                int bcLen = this.bc.Length;
                if (bcLen > 0)
                {
                    double[] aux = new double[bcLen];
                    for (int i = 0; i < bcLen; i++)
                    {
                        aux[i] = this.bc[i];
                    }

                    tdv.bc = aux;
                }
            }

            if (this.bcsd != null)
            {
                tdv.bcsd = (LANBEFEN.Timeseries.Utility.PeriodicDate)this.bcsd.copy();
            }
            return tdv;
        }
    }
}
