/*
 * Keeps an ordered list of timeseries objects, together with collection-level metadata, and
 * provides lookup, insertion, removal and bulk operations over them. Most bulk methods walk the
 * list by index or by foreach and hand the real work to each series (truncate, reverse,
 * replaceNAs, distributeTo, transform). Before that, the collection settles any shared parameter,
 * such as a date range per frequency, a target frequency or a total weight. The private
 * per-frequency earliest-start and latest-end helpers feed padWithNAs, CompositeIndex and the
 * public EarliestStartDate and LatestEndDate. setInterval and ConvertAverage work on clones and
 * return a new collection, while most other operations change the stored series in place.
 */
using System;
using System.Collections;
using LANBEFEN.Timeseries.Utility;
using LANBEFEN.Application;
using System.Xml.Serialization;
using MisaTro.DataInsight.LocalStorage;

namespace LANBEFEN.Timeseries
{
	[Serializable]

    [XmlInclude(typeof(TimeseriesCollection))]
	
	/// <summary>
	/// Timeseries collection
	/// </summary>
	public class TimeseriesCollection
	{
		/// <summary>
		/// Untyped list holding Timeseries objects, including TimeseriesFormula and CustomSeries
		/// items; every reader casts entries back to Timeseries, so only Timeseries-derived objects
		/// can be stored. Both constructors create it, and count, clear, add and insert still check
		/// it for null before use.
		/// </summary>
		private ArrayList m_series;
        /// <summary>
        /// Collection-level metadata, created empty by the constructors and replaceable through the
        /// metadata property setter.
        /// </summary>
        private TimeseriesCollectionMetadata m_metadata;

        /// <summary>
        /// Shared by both constructors so each instance starts with an empty list and a fresh
        /// metadata object before anything is added.
        /// </summary>
        private void default_initialization()
        {
            m_series = new ArrayList();
            m_metadata = new TimeseriesCollectionMetadata();
        }

		/// <summary>
		/// Construct
		/// </summary>
		public TimeseriesCollection()
		{
            default_initialization();
		}

        /// <summary>
        /// Construct
        /// </summary>
        public TimeseriesCollection(Timeseries ts)
        {
            default_initialization();
            // The collection starts with exactly one entry, the given series, held by reference
            // rather than copied.
            add(ts);
        }

		/// <summary>
		/// Get the number of timeseries in this collection
		/// </summary>
		/// <returns>the number of series in this collection</returns>
		public int count()
		{
			// Returning 0 for a missing list lets the other methods use count() > 0 as their
			// single guard before touching the series.
			int cnt = 0;
			if(m_series != null)
			{
				cnt = m_series.Count;
			}
			return(cnt);
		}

		/// <summary>
		/// clear
		/// </summary>
		public void clear()
		{
			if(m_series != null) 
            { 
                m_series.Clear(); 
            }
		}

		/// <summary>
		/// Add a timeseries to this collection
		/// </summary>
		/// <param name="ts">a timeseries to add</param>
		public void add(Timeseries ts)
		{
			if(m_series == null)
			{
				m_series = new ArrayList();
			}
			// Appends at the end without checking for duplicates, so the same object can appear
			// more than once and later lookups return its first position.
			m_series.Add((Timeseries)ts);
		}

        /// <summary>
        /// add a collection of timeseries
        /// </summary>
        public void add(TimeseriesCollection tsc)
        {
            // A null argument is ignored; otherwise every series of tsc is appended in tsc's
            // enumeration order.
            if ( tsc != null )
            {
                // Enumerates tsc's own ArrayList through its GetEnumerator and appends the same
                // object references, so both collections then share those series.
                foreach ( Timeseries ts in tsc )
                {
                    add(ts);
                }
            }
        }

        /// <summary>
        /// insert a timeseries at a given index
        /// </summary>
        public void insert(Timeseries ts, int index)
        {
            if (m_series == null)
            {
                m_series = new ArrayList();
            }

            // Example: with 3 items, index -2 is clamped to 0 and inserts at the front, index 3 or
            // 7 appends at the end, and index 1 inserts before the current second item.
            int cnt = this.count();
            // On an empty list any index, negative or large, simply appends.
            if (cnt == 0)
            {
                add(ts);
                return;
            }

            if (index < 0)
            {
                index = 0;
            }
            // An index at or past the end appends instead of letting ArrayList.Insert throw for
            // index > count.
            if (cnt <= index)
            {
                add(ts);
                return;
            }

            this.series.Insert(index, ts);
        }

		/// <summary>
		/// Remove the i-th timeseries in this collection
		/// </summary>
		/// <param name="n">the index to the timeseries to remove</param>
		public void remove(int n)
		{
			// Indexes outside 0..count-1, negatives included, are ignored and leave the collection
			// unchanged.
			if(n < this.count() && n >= 0)
			{
                this.series.RemoveAt(n);
			}
		}

        /// <summary>
        /// Remove the timeseries in this collection
        /// </summary>
        /// <param name="ts">the timeseries to remove</param>
        public void remove ( Timeseries ts )
        {
            if ( this.count() > 0 )
            {
                try
                {
                    // Matches by content, not by reference: a formula series is matched by its
                    // formula string, and other series by identifier with formula items excluded
                    // from the search. The first match in list order is the one removed.
                    Timeseries cat = null;

                    if (ts is TimeseriesFormula)
                    {
                        if (ts.metadata != null && ts.metadata.Formula != null)
                        {
                            cat = this.FindFormulaSeries(ts.metadata.Formula);
                        }
                    }
                    else
                    {
                        // If ts.metadata is null this throws, and the catch below leaves the
                        // collection untouched.
                        cat = this.FindSeries(ts.metadata.identifier, false);
                    }

                    if (cat != null)
                    {
                         // ArrayList.Remove takes out the first occurrence of the found object, so
                         // a duplicated entry keeps its later copies.
                         this.series.Remove(cat);
                    }
                }
                catch (Exception exc)
                {
                    String sMessage = exc.Message;
                }
            }
        }

		/// <summary>
		/// Get the i-th timeseries in this collection
		/// </summary>
		/// <param name="index">the index to the ith timeseries</param>
		/// <returns>Timeseries, the ith timeseries or NIL if i is out of range</returns>
		public Timeseries getSeries(int index)
		{
			Timeseries ts = null;
			// Only the upper bound is tested; an index equal to or past count returns null.
			if(this.count() > index)
			{
				ts = (Timeseries)m_series[index];
			}
			return(ts);
		}

        /// <summary>
        /// Gets a timeseries by its id
        /// </summary>        
        public Timeseries getSeriesById(ulong seriesid)
        {
            Timeseries ts = null;
            if (this.series != null && this.series.Count > 0)
            {
                foreach (Timeseries t in this.series)
                {
                    // Returns the first series, in list order, whose identifier id equals
                    // seriesid; entries without metadata or identifier are skipped, and no match
                    // returns null.
                    if (t.metadata != null && t.metadata.identifier != null && 
                        t.metadata.identifier.id == seriesid)
                    {
                        ts = t;
                        break;
                    }
                }
            }
            return (ts);
        }


        /// <summary>
        /// Gathers every series whose identifier's zalvinor part has the given Number into a new
        /// collection, keeping list order. The objects are shared, not cloned, and a missing
        /// metadata, identifier or zalvinor part simply excludes a series, so no match gives an
        /// empty collection.
        /// </summary>
        public TimeseriesCollection getSeriesByZALVINORNumber(int number)
        {
            TimeseriesCollection tsc = new TimeseriesCollection();

            if (this.series != null && this.series.Count > 0)
            {
                foreach (Timeseries t in this.series)
                {
                    if (t.metadata != null && t.metadata.identifier != null && 
                        t.metadata.identifier.zalvinor != null && 
                        t.metadata.identifier.zalvinor.Number == number)
                    {
                        tsc.add(t);
                    }
                }
            }
            return (tsc);
        }


        /// <summary>
        /// Find the subset
        /// </summary>
        public TimeseriesCollection Subset(TimeseriesCollection series)
        {
            // For each series of the argument, finds a series in this collection with an equal
            // identifier (formula series included) and gathers the matches in the argument's
            // order. Misses are skipped, so the result can be shorter than the argument, and
            // repeated identifiers in the argument add the same object more than once.
            TimeseriesCollection tsc = new TimeseriesCollection();
            if (count() > 0 && series != null)
            {
                Timeseries ts;
                foreach (Timeseries cat in series)
                {
                    ts = this.FindSeries(cat.metadata.identifier);
                    if (ts != null)
                    {
                        tsc.add(ts);
                    }
                }
            }
            return (tsc);
        }


        /// <summary>
        /// Search the timeseries in this series whose identifier matches 
        /// a given identifier.
        /// </summary>
        /// <param name="identifier">a timeseries identifier</param>
        /// <returns>
        /// the timeseries or NIL if the identifier was not 
        /// found in this collection
        /// </returns>
        public Timeseries FindSeries(TimeseriesIdentifier identifier)
        {
            // The one-argument form searches all entries, formula series included.
            return (FindSeries( identifier, true ));
        }
        /// <summary>
        /// With findFormulaSeries false, TimeseriesFormula entries are skipped so only ordinary
        /// series can match. Equality goes through TimeseriesIdentifier.Equals, the first match in
        /// list order wins, and a null identifier or an empty collection returns null.
        /// </summary>
        public Timeseries FindSeries(TimeseriesIdentifier identifier, bool findFormulaSeries )
        {
            Timeseries ts = null;
            if (identifier != null && this.count() > 0)
            {
                bool ok;
                foreach (Timeseries cat in series)
                {
                    ok = true;
                    if ( cat is TimeseriesFormula)
                    {
                        if ( !findFormulaSeries )
                        {
                            ok = false;
                        }
                    }

                    if (ok && cat.metadata != null && 
                        cat.metadata.identifier != null && 
                        cat.metadata.identifier.Equals(identifier))
                    {
                        ts = cat;
                        break;
                    }
                }
            }
            return (ts);
        }
        public TimeseriesFormula FindFormulaSeries(String formula)
        {
            TimeseriesFormula tf = null;
            // A null or empty formula returns null without scanning; otherwise the comparison is
            // an exact, case-sensitive string match on metadata.Formula.
            if (formula != null && formula.Length > 0  &&
                this.count() > 0)
            {
                TimeseriesFormula temp;
                foreach (Timeseries cat in series)
                {
                    if (cat is TimeseriesFormula && 
                        cat.metadata != null && 
                        cat.metadata.Formula != null )
                    {
                        temp = (TimeseriesFormula)cat;
                        if (formula.Equals(temp.metadata.Formula))
                        {
                                tf = temp;
                                break;
                        }
                    }
                }
            }
            return (tf);
        }

        /// <summary>
        /// Return the timeseries' collection
        /// </summary>
        [XmlElement(typeof(Timeseries))]
        [XmlElement(typeof(TimeseriesFormula))]
        public ArrayList series
        {
            get
            {
                return (m_series);
            }
        }

        /// <summary>
        /// Return the metadata
        /// </summary>
        public TimeseriesCollectionMetadata metadata
        {
            get
            {
                return (m_metadata);
            }
            set
            {
                m_metadata = value;
            }
        }

        /// <summary>
        /// Examine all date ranges of the timeseries in this collection.
        /// If some series have earlier start dates or later end dates than others,
        /// pad the series with missing values as needed.
        /// Only existing data is examined and replaced.
        /// </summary>
        public void padWithNAs()
        {
            // Runs the per-frequency padding once for each frequency returned by
            // Frequency.frequencies(), so series are aligned only with others of the same
            // frequency and different frequencies keep their own ranges.
            if (this.count() > 0)
            {
                Frequencies fq = Frequency.frequencies();
                foreach (Frequency f in fq)
                {
                    padWithNAs(f);
                }
            }
        }

        /// <summary>
        /// set date range
        /// </summary>
        private void setDateRange(Timeseries ts, TimeseriesDate startDate,TimeseriesDate endDate)
        {
            // A null series is skipped, so callers can pass getSeries results directly.
            if (ts != null)
            {
                ts.setDateRange(startDate, endDate);
            }
        }

        /// <summary>
        /// Code for dealing with one frequency
        /// </summary>
        private void padWithNAs(Frequency f)
        {
            // Both bounds come only from series whose data interval has frequency f. Example: two
            // monthly series covering periods 3 to 40 and 10 to 50 are both given the range 3 to
            // 50, while a quarterly series in the same collection is untouched.
            TimeseriesDate start = this.earliestStartDate(f);
            TimeseriesDate end = this.latestEndDate(f);

            // Proceeds when at least one bound exists; when no series has this frequency both are
            // null and nothing happens. A single null bound is passed to setDateRange as is.
            if (start != null || end != null)
            {
                for (int i = 0; i < this.count(); i++)
                {
                    Timeseries ts = this.getSeries(i);
                    Frequency f2 = null;
                    // The series frequency is read from the data interval first; if that throws
                    // (for example with no data loaded), the frequency of the identifier's
                    // galtavex part is used instead, and if that throws too, the exception leaves
                    // padWithNAs.
                    try
                    {
                        f2 = ts.data.vector.interval.frequency;
                    }
                    catch (Exception)
                    {
                        try
                        {
                            f2 = ts.metadata.identifier.galtavex.frequency;
                        }
                        catch (Exception)
                        {
                            throw;
                        }
                    }
                    if ( f.isSameFrequency ( f2 ) )
                    {
                        this.setDateRange(ts, start, end);
                    }
                }
            }
        }

        /// <summary>
        /// calculate (usual) end date
        /// </summary>
        private CalendarDate __CalculateEndDate(LANBEFEN.Timeseries.Timeseries ts, TimeseriesDate endDate)
        {
            // Turns any kind of interval end into a concrete CalendarDate for this series. A null
            // end means the series' own loaded end, and failing to read it gives null. The type
            // tests run in the order PeriodicDate, TodaySpan, CalendarCurrentDate, CalendarDate;
            // the first match wins, and any other date kind yields null.
            CalendarDate dEnd = null;

            if (endDate == null)
            {
                try
                {
                    dEnd = ts.data.vector.interval.end.toCalendarDate();
                }
                catch
                {

                }
            }
            else if (endDate is PeriodicDate)
            {
                dEnd = ((PeriodicDate)endDate).toCalendarDate();
            }
            else if (endDate is TodaySpan)
            {
                dEnd = (((TodaySpan)endDate).CalculateDate());
            }
            else if (endDate is CalendarCurrentDate)
            {
                try
                {
                    CalendarCurrentDate cc = (CalendarCurrentDate)endDate;
                    dEnd = cc.toCalendarDate();
                    // A nonzero offset moves the current date by that many periods of the series'
                    // own frequency. Example: for a quarterly series with offset -2, the date is
                    // turned into its quarter, moved back two quarters and converted back to a
                    // calendar date.
                    if (cc.offset != 0)
                    {
                        Frequency freq = ts.data.vector.interval.frequency;
                        PeriodicDate pd = new PeriodicDate();
                        pd.frequency = freq;
                        pd.fromCalendarDate(dEnd);
                        pd.advancePeriods(cc.offset);
                        dEnd = pd.toCalendarDate();
                    }
                }
                catch (Exception exc)
                {
                    String sMessage = exc.Message;
                }
            }
            else if (endDate is CalendarDate)
            {
                dEnd = endDate.toCalendarDate();
            }
            return (dEnd);
        }

        /// <summary>
        /// Calculate usual start date
        /// </summary>
        private CalendarDate __CalculateStartDate(LANBEFEN.Timeseries.Timeseries ts, LANBEFEN.Timeseries.Utility.CalendarDate endDate, LANBEFEN.Timeseries.Utility.TimeseriesDate startDate)
        {
            // The start is resolved after the end because the relative kinds count back from it:
            // NumberOfPeriodsDate and DateSpan both use endDate. A null startDate, or an
            // unrecognised kind, returns null.
            CalendarDate dStart = null;

            if (startDate != null)
            {
                if (startDate is PeriodicDate)
                {
                    dStart = startDate.toCalendarDate();
                }
                else if (startDate is NumberOfPeriodsDate)
                {
                    try
                    {
                        PeriodicDate psd = endDate.toPeriodicDate(ts.data.vector.interval.frequency);
                        int nop = ((NumberOfPeriodsDate)startDate).numberOfPeriods;
                        // Moving back nop - 1 periods makes the window include the end period.
                        // Example: a monthly end at period 24 with numberOfPeriods 12 moves to
                        // period 13, so periods 13 to 24 give exactly 12 observations.
                        psd.advancePeriods(-(nop - 1));
                        dStart = psd.toCalendarDate();
                    }
                    catch
                    {
                    }
                }
                else if (startDate is DateSpan)
                {
                    dStart = ((DateSpan)startDate).CalculateDate(endDate);
                }
                else if (startDate is TodaySpan)
                {
                    dStart = (((TodaySpan)startDate).CalculateDate());
                }
                else if (startDate is CalendarCurrentDate)
                {
                    try
                    {
                        CalendarCurrentDate cc = (CalendarCurrentDate)startDate;
                        dStart = cc.toCalendarDate();
                        if (cc.offset != 0)
                        {
                            Frequency freq = ts.data.vector.interval.frequency;
                            PeriodicDate pd = new PeriodicDate();
                            pd.frequency = freq;
                            pd.fromCalendarDate(dStart);
                            pd.advancePeriods(cc.offset);
                            dStart = pd.toCalendarDate();
                        }
                    }
                    catch (Exception exc)
                    {
                        String sMessage = exc.Message;
                    }
                }
                else if (startDate is CalendarDate)
                {
                    dStart = startDate.toCalendarDate();
                }
            }

            return (dStart);
        }

        /// <summary>
        /// Populate the timeseries so they all have the same date range.
        /// THIS DOES NOT WORK ON AN INDIVIDUAL SERIES BASIS
        /// </summary>
        public TimeseriesCollection setInterval(Interval interval)
        {
            // Builds a new collection of clones, each with the date range that interval implies
            // for that particular series; the original series keep their ranges. A null interval
            // or an empty collection yields an empty result.
            TimeseriesCollection tsc = new TimeseriesCollection();
            if (interval != null && count() > 0)
            {
                CalendarDate dEnd, dStart;

                foreach (Timeseries ts in series)
                {
                    // The end is computed first because relative start dates such as a number of
                    // periods or a date span are measured back from it.
                    dEnd = this.__CalculateEndDate(ts, interval.end);
                    dStart = this.__CalculateStartDate(ts, dEnd, interval.start);

                    #region Adjust weekly dates to Sunday & Friday meridian crossing points

                    if (ts.data != null && ts.data.vector != null && ts.data.vector.interval != null &&
                        ts.data.vector.interval.frequency != null)
                    {
                        // Weekly and weekday series have their computed bounds snapped by
                        // adjustWeeklyDates or adjustDates on a temporary Interval before use. The
                        // casts below throw InvalidCastException if those methods leave a
                        // non-CalendarDate bound.
                        if (ts.data.vector.interval.frequency.isWeekly() || ts.data.vector.interval.frequency.isWeekDay())
                        {
                            Interval tempInterval = new Interval();
                            tempInterval.start = dStart;
                            tempInterval.end = dEnd;
                            tempInterval.frequency = ts.data.vector.interval.frequency;

                            if (tempInterval.frequency.isWeekly())
                            {
                                tempInterval.adjustWeeklyDates();
                            }
                            else
                            {
                                tempInterval.adjustDates();
                            }

                            dStart = (CalendarDate)tempInterval.start;
                            dEnd = (CalendarDate)tempInterval.end;
                        }
                    }
                    #endregion
                
                    // Each branch clones through the matching type and sets the range on the clone
                    // only, so this collection is unchanged and the result holds independent
                    // objects.
                    if (ts is TimeseriesFormula)
                    {
                        TimeseriesFormula cat = (TimeseriesFormula)ts;
                        TimeseriesFormula tf = (TimeseriesFormula)cat.Clone();
                        setDateRange(tf, dStart, dEnd);
                        tsc.add(tf);
                    }
                    else if (ts is CustomSeries)
                    {
                        CustomSeries csobj = (CustomSeries)ts;
                        CustomSeries csClone = (CustomSeries)csobj.Clone();
                        setDateRange(csClone, dStart, dEnd);
                        tsc.add(csClone);
                    }
                    else
                    {
                        Timeseries ts2 = (Timeseries)ts.Clone();
                        setDateRange(ts2, dStart, dEnd);
                        tsc.add(ts2);
                    }
                }
            }
            return (tsc);
        }

        /// <summary>
        /// Calculate the earliest start date for a given frequency.
        /// If there are NO series with a user specified frequency, return 
        /// a null date instance
        /// </summary>
        /// <returns>the earliest start date of a given frequency</returns>
        private TimeseriesDate earliestStartDate(Frequency f)
        {
            // Only series whose data interval has frequency f and a non-null start take part, and
            // isEarlierThan keeps the earliest start. The result is null when none match, and any
            // exception during the scan is swallowed so the date found so far is returned.
            TimeseriesDate dStart = null;

            try
            {
                for (int i = 0; i < this.count(); i++)
                {
                    Timeseries ts = this.getSeries(i);

                    if (ts.data != null && ts.data.vector != null &&
                        ts.data.vector.interval != null && ts.data.vector.interval.frequency != null &&
                        ts.data.vector.interval.start != null && f.isSameFrequency(ts.data.vector.interval.frequency))
                    {
                        if (dStart == null)
                        {
                            dStart = ts.data.vector.interval.start;
                        }
                        else
                        {
                            TimeseriesDate d = ts.data.vector.interval.start;
                            // On equal dates the first series' start object is kept, because only
                            // a strictly earlier date replaces it.
                            if (d.isEarlierThan(dStart))
                            {
                                dStart = d;
                            }
                        }
                    }
                }
            }
            catch
            {
            }
            return (dStart);
        }

        /// <summary>
        /// Calculate the latest end date for a given frequency.
        /// If there are NO series with a user specified frequency, return 
        /// a null date instance
        /// </summary>
        /// <returns>the latest end date of a given frequency</returns>
        private TimeseriesDate latestEndDate(Frequency f)
        {
            // Mirror of earliestStartDate for ends: only series of frequency f with a non-null end
            // count, isLaterThan keeps the latest, the result is null when none match, and an
            // exception returns the date found so far.
            TimeseriesDate dEnd = null;
            try
            {
                for (int i = 0; i < this.count(); i++)
                {
                    Timeseries ts = this.getSeries(i);

                    if (ts.data != null && ts.data.vector != null &&
                        ts.data.vector.interval != null && ts.data.vector.interval.frequency != null &&
                        ts.data.vector.interval.end != null && f.isSameFrequency(ts.data.vector.interval.frequency))
                    {
                        if (dEnd == null)
                        {
                            dEnd = ts.data.vector.interval.end;
                        }
                        else
                        {
                            TimeseriesDate d = ts.data.vector.interval.end;
                            if (d.isLaterThan(dEnd))
                            {
                                dEnd = d;
                            }
                        }
                    }
                }
            }
            catch
            {
            }
            return (dEnd);
        }

        /// <summary>
        /// This method takes timeseries in which the frequency
        /// was not added to the interval, and correctly sets the
        /// frequency. 
        /// </summary>
        public void setDataIntervalFrequencies()
        {
            // Only fills data intervals whose frequency is null; an existing frequency is never
            // overwritten.
            if (this.count() > 0)
            {
                for (int i = 0; i < this.count(); i++)
                {
                    Timeseries ts = this.getSeries(i);
                    if (ts.data != null && ts.data.vector != null &&
                        ts.data.vector.interval != null && ts.data.vector.interval.frequency == null)
                    {
                        try
                        {
                            // The galtavex frequency is preferred; otherwise a Frequency is built
                            // from the belrobex version. A failure such as missing metadata is
                            // swallowed for that series only, so the loop goes on to the next one.
                            if (ts.metadata.identifier.galtavex != null)
                            {
                                ts.data.vector.interval.frequency = ts.metadata.identifier.galtavex.frequency;
                            }
                            else if (ts.metadata.identifier.belrobex != null)
                            {
                                ts.data.vector.interval.frequency = new Frequency(ts.metadata.identifier.belrobex.version);
                            }
                        }
                        catch
                        {
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Loop through all timeseries in this collection,
        /// apply the transformation as listed in the functions collection.
        /// It applies the functions as given in the custom series object
        /// (not the general Timeseries collection)
        /// </summary>
        public void applyFunctions ( TimeseriesOptions tso )
        {
            // Applies each function named in fnToApply in list order, and the resulting series
            // replaces the entry at the same index. Series with no list are left as they are.
            if (this.count() > 0)
            {
                for (int i = 0; i < this.count(); i++)
                {
                    Timeseries ts = this.getSeries(i);
                    
                    // Perform the transformations
                    //
                    if (ts.metadata.fnToApply != null)
                    {
                        try
                        {
                            ArrayList al = ts.metadata.fnToApply;
                            foreach (String fnname in al)
                            {
                                // Each transform returns a series that feeds the next call.
                                // Example: fnToApply ["a", "b"] yields ts.transform("a",
                                // tso).transform("b", tso).
                                ts = ts.transform(fnname, tso);
                            }
                            // Written back only after every function has succeeded; if one throws,
                            // the catch leaves the original series at index i unchanged.
                            this.series [i] = ts;
                        }
                        catch
                        {
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Initialize the function codes list based on the one provided in tsc
        /// </summary>
        public void setFunctions(TimeseriesCollection tsc)
        {
            // Copies the function-name lists by position from tsc, and only when both collections
            // hold the same number of series. The ArrayList reference itself is assigned, so both
            // series then share one list and later edits show in both.
            if (this.count() == tsc.count())
            {
                for (int i = 0; i < this.count(); i++)
                {
                    this.getSeries(i).metadata.fnToApply = tsc.getSeries(i).metadata.fnToApply;
                }
            }
        }

        /// <summary>
        /// Return whether any of the timeseries has a data exception
        /// </summary>
        public bool anyExceptions()
        {
            // Stops at the first series that is truncated or has fnOK false; an empty collection
            // returns false.
            bool isAnyException = false;

            if (this.count() > 0)
            {
                for (int i = 0; i < this.count(); i++)
                {
                    Timeseries ts = this.getSeries(i);

                    if (ts.metadata.truncated || !ts.metadata.fnOK)
                    {
                        isAnyException = true;
                        break;
                    }
                }
            }

            return (isAnyException);
        }

        /// <summary>
        /// The first series is always cut with ts.truncate(maxObservations). Its frequency, start
        /// and end are then recorded, and each later series with the same frequency code is set to
        /// exactly that range instead of being truncated on its own, which keeps same-frequency
        /// series aligned with the first. Example: after a first monthly series is cut to 100
        /// observations, a second monthly series gets that same start and end, while a quarterly
        /// one is truncated independently to 100.
        /// </summary>
        public void truncate(ulong maxObservations)
        {
            Frequency freqBase = null;

            CalendarDate startDate = null;
            CalendarDate endDate = null;

            if (this.count() > 0)
            {
                for (int i = 0; i < this.count(); i++)
                {
                    Timeseries ts = this.getSeries(i);
                    if (ts != null)
                    {
                        Frequency f = null;
                        if (ts.data != null && ts.data.vector != null && ts.data.vector.interval != null)
                        {
                            f = ts.data.vector.interval.frequency;
                        }

                        // Any missing base value (frequency, start or end), or a series without a
                        // loaded frequency, falls back to the series' own truncate.
                        if (freqBase == null || startDate == null || endDate == null || f == null)
                        {
                            ts.truncate(maxObservations);
                        }
                        else if (f.code == freqBase.code)
                        {
                            ts.setDateRange(startDate, endDate);
                        }
                        else
                        {
                            ts.truncate(maxObservations);
                        }

                        // The base is read after the first series has been processed, so it
                        // reflects the truncated range. The start and end are recorded only if
                        // they are CalendarDate instances, and the frequency only if it is valid.
                        // If the first series is null or has no interval, nothing is recorded and
                        // every series is truncated independently.
                        if (i == 0)
                        {
                            if (ts.data != null && ts.data.vector != null && ts.data.vector.interval != null)
                            {
                                Interval iObj = ts.data.vector.interval;

                                if (iObj.frequency != null && iObj.frequency.isValid())
                                {
                                    freqBase = ts.data.vector.interval.frequency;
                                }

                                if (iObj.start != null && iObj.start is CalendarDate)
                                {
                                    startDate = (CalendarDate)ts.data.vector.interval.start;
                                }

                                if (iObj.end != null && iObj.end is CalendarDate)
                                {
                                    endDate = (CalendarDate)ts.data.vector.interval.end;
                                }
                            }
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Reverse all timeseries in this collection
        /// </summary>
        public void reverse()
        {
            // Each series reverses itself in place; the order of series in the list is not
            // changed.
            if (this.count() > 0)
            {
                for (int i = 0; i < this.count(); i++)
                {
                    Timeseries ts = this.getSeries(i);
                    ts.reverse();
                }
            }
        }

        /// <summary>
        /// Replace the missing values in the timeseries in this collection
        /// </summary>        
        public void replaceNAs()
        {
            // Each series replaces its own missing values in place, in list order.
            if (this.count() > 0)
            {
                for (int i = 0; i < this.count(); i++)
                {
                    Timeseries ts = this.getSeries(i);
                    ts.replaceNAs();
                }
            }
        }

        /// <summary>
        /// Define the GetEnumerator method that allows
        /// the timeseries collection to be iterated within a
        /// foreach loop ... returns the enumerator to the underlying
        /// data structure
        /// </summary>
        /// <returns>an array of timeseries</returns>
        public IEnumerator GetEnumerator()
        {
            // foreach works on this class through the public GetEnumerator pattern. It walks the
            // underlying ArrayList, so adding or removing entries during such a loop makes the
            // enumerator throw InvalidOperationException.
            return (this.series.GetEnumerator());
        }

        /// <summary>
        /// Reads the frequency code from each series' metadata attributes, with UNSPECIFIED treated
        /// as neutral and series without attributes skipped. It returns the one code that all
        /// specified series share, or null when they disagree, none specify one, or the collection
        /// is empty. Example: M, UNSPECIFIED, M gives monthly; M, Q gives null.
        /// </summary>
        public Frequency commonFrequency()
        {
            Frequency f = null;

            if ( this.count() > 0)
            {
                Frequency.FrequencyCode freq = Frequency.FrequencyCode.UNSPECIFIED;
                foreach (Timeseries ts in series)
                {
                    if (ts.metadata != null && ts.metadata.attributes != null)
                    {
                        if (freq == Frequency.FrequencyCode.UNSPECIFIED)
                        {
                            freq = ts.metadata.attributes.frequencyCode;
                        }
                        else if (ts.metadata.attributes.frequencyCode != Frequency.FrequencyCode.UNSPECIFIED &&
                            freq != ts.metadata.attributes.frequencyCode)
                        {
                            freq = Frequency.FrequencyCode.UNSPECIFIED;
                            break;
                        }
                    }
                }

                if (freq != Frequency.FrequencyCode.UNSPECIFIED)
                {
                    f = new Frequency(freq);
                }
            }

            return (f);
        }

        /// <summary>
        /// Stricter than commonFrequency: it uses the loaded data-interval frequency, and any
        /// series without one makes the result null. Example: two monthly series give monthly, but
        /// adding a series with no loaded interval gives null.
        /// </summary>
        public Frequency commonLoadedFrequency()
        {
            Frequency f = null;

            if (this.count() > 0)
            {
                Frequency.FrequencyCode freq = Frequency.FrequencyCode.UNSPECIFIED;
                foreach (Timeseries ts in series)
                {
                    if (ts.data != null && ts.data.vector != null &&
                        ts.data.vector.interval != null && ts.data.vector.interval.frequency != null)
                    {
                            if (freq == Frequency.FrequencyCode.UNSPECIFIED)
                            {
                                freq = ts.data.vector.interval.frequency.frequencyCode;
                            }
                            else if (freq != ts.data.vector.interval.frequency.frequencyCode)                                
                            {
                                freq = Frequency.FrequencyCode.UNSPECIFIED;
                                break;
                            }
                    }
                    else
                    {
                        freq = Frequency.FrequencyCode.UNSPECIFIED;
                        break;
                    }
                }

                if ( freq != Frequency.FrequencyCode.UNSPECIFIED)
                {
                    f = new Frequency(freq);
                }
            }

            return (f);
        }

        /// <summary>
        /// Starts from an UNSPECIFIED Frequency and overwrites its code whenever a series'
        /// frequency is higher by isHigherFrequency. The series' frequency is its loaded frequency,
        /// or its available frequency when check_attribute is true and nothing is loaded. While f
        /// is still invalid, the next series sets the code unconditionally. Exceptions are
        /// swallowed per series, so the rest are still examined, and the result is an invalid
        /// Frequency if nothing usable is found.
        /// </summary>
        public Frequency highestFrequencyInCollection(bool check_attribute)
        {
            Frequency f = new Frequency();       // initialized to UNSPECIFIED

            if (this.series != null && this.series.Count > 0)
            {
                foreach (Timeseries ts in this.series)
                {
                    try
                    {
                        Frequency f2 = ts.loadedFrequency();
                        if (f2 == null)
                        {
                            if (check_attribute)
                            {
                                f2 = ts.availableFrequency();
                            }
                        }
                        if (f.isValid())
                        {
                            if (f2 != null && f2.isHigherFrequency(f))
                            {
                                // Only the code is copied into f, so the returned object stays
                                // this method's own instance and never aliases a series'
                                // Frequency.
                                f.code = f2.code;
                            }
                        }
                        else
                        {
                            f.code = f2.code;
                        }
                    }
                    catch
                    {
                    }
                }
            }
            return (f);
        }

        /// <summary>
        /// Mirror of highestFrequencyInCollection using isLowerFrequency: the first usable code is
        /// taken, and later codes replace it only when they are lower.
        /// </summary>
        public Frequency lowestFrequencyInCollection(bool check_attribute)
        {
            Frequency f = new Frequency();       // initialized to UNSPECIFIED

            if (this.series != null && this.series.Count > 0)
            {
                foreach (Timeseries ts in this.series)
                {
                    try
                    {
                        Frequency f2 = ts.loadedFrequency();
                        if (f2 == null)
                        {
                            if (check_attribute)
                            {
                                f2 = ts.availableFrequency();
                            }
                        }
                        if (f.isValid())
                        {
                            if (f2 != null && f2.isLowerFrequency(f))
                            {
                                f.code = f2.code;
                            }
                        }
                        else
                        {
                            f.code = f2.code;
                        }
                    }
                    catch
                    {

                    }
                }
            }
            return (f);
        }

        /// <summary>
        /// Calculate FrequencyCounts for this collection
        /// </summary>
        /// <returns>FrequencyCounts object</returns>
        public FrequencyCounts GetFrequencyCounts()
        {
            // Each series adds 1 under its loaded frequency code, or under its available frequency
            // code when nothing is loaded. An empty collection returns empty counts.
            FrequencyCounts fc = new FrequencyCounts();

            if (this.count() > 0)
            {
                foreach (Timeseries ts in this.series)
                {
                    Frequency f = ts.loadedFrequency();
                    if (f == null)
                    {
                        f = ts.availableFrequency();
                    }
                    fc.addCount(f.frequencyCode, 1);
                }
            }

            return (fc);
        }

        /// <summary>
        /// Determine if any timeseries in this collection is of a given frequency.
        /// No changes are made to this collection.
        /// 
        /// Note that the check_attribute flag allows you to search the 'available' frequency.
        /// This assumes that the series in this collection has a correct frequencycode
        /// set in the attribute attached (typically, only true for GALTAVEX series
        /// loaded with the direct loader)
        /// </summary>
        /// <param name="frequency">the sought frequency</param>
        /// <param name="check_attribute">whether to check the available frequency if defined</param>
        /// <returns>true or false</returns>
        public bool containsAny(Frequency frequency, bool check_attribute)
        {
            // Stops at the first series whose loaded frequency, or available frequency when
            // check_attribute is set and nothing is loaded, matches by isSameFrequency. Series
            // with no determinable frequency are skipped, and a null frequency or an empty
            // collection returns false.
            bool containsFrequency = false;

            if (frequency != null && this.count() > 0)
            {
                foreach (Timeseries ts in series)
                {
                    Frequency freqSeries = ts.loadedFrequency();
                    if (freqSeries == null)
                    {
                        if (check_attribute)
                        {
                            freqSeries = ts.availableFrequency();
                        }
                    }
                    if (freqSeries != null)
                    {
                        if (freqSeries.isSameFrequency(frequency))
                        {
                            containsFrequency = true;
                            break;
                        }
                    }
                }
            }
            return (containsFrequency);
        }

        /// <summary>
        /// Check to see if this collection contains both quarterly and monthly series only
        /// </summary>
        /// <param name="check_attribute">whether to query the attribute object</param>
        /// <returns>true or false</returns>
        public bool containsQandM(bool check_attribute)
        {
            // Returns true when each series is either quarterly or monthly. It does not require
            // both kinds to be present, so an all-monthly collection also returns true. A series
            // with an unknown frequency, or any other frequency, makes the result false, and so
            // does an empty collection.
            bool ok = false;

            if (this.count() > 0)
            {
                ok = true;
                foreach (Timeseries ts in series)
                {
                    Frequency freqSeries = ts.loadedFrequency();
                    if (freqSeries == null)
                    {
                        if (check_attribute)
                        {
                            freqSeries = ts.availableFrequency();
                        }
                    }
                    if (freqSeries == null)
                    {
                        ok = false;
                        break;
                    }
                    if (!freqSeries.isQuarterly() &&
                        !freqSeries.isMonthly())
                    {
                        ok = false;
                        break;
                    }
                }
            }

            return (ok);
        }

        /// <summary>
        /// True when at least two weekly series carry different frequency codes. Non-weekly series,
        /// and series whose loaded frequency cannot be read, are ignored, and once a difference is
        /// found the flag skips the remaining entries.
        /// </summary>
        private bool hasWeeklyVariants()
        {
            bool foundWeeklyVariants = false;
            Frequency f = null;

            foreach (Timeseries ts in this.series )
            {
                if (!foundWeeklyVariants)
                {
                    Frequency g = null;

                    try
                    {
                        g = ts.data.vector.interval.frequency;
                    }
                    catch
                    {
                    }

                    if (g != null && g.isWeekly() )
                    {
                        if (f == null)
                        {
                            f = g;
                        }
                        else if (g.code != f.code)
                        {
                            foundWeeklyVariants = true;
                        }
                    }
                }
            }

            return ( foundWeeklyVariants );
        }

        /// <summary>
        /// True when any series' loaded frequency isRegular; series whose frequency cannot be read
        /// are ignored.
        /// </summary>
        private bool hasRegularFrequency()
        {
            bool foundRegular = false;

            foreach (Timeseries ts in this.series)
            {
                if (!foundRegular)
                {
                    try
                    {
                        if (ts.data.vector.interval.frequency.isRegular())
                        {
                            foundRegular = true;
                        }
                    }
                    catch
                    {
                    }
                }
            }
            return(foundRegular); 
        }

        /// <summary>
        /// find the highest frequency in this collection
        /// and extend/aggregate the other timeseries to match this one
        /// </summary>
        public void distributeToHighestFrequency()
        {
            // The target is the highest loaded frequency, since attributes are not consulted. A
            // weekday target always becomes daily, and a weekly target becomes daily when the
            // weekly series differ in code or any series has a regular frequency. Every series is
            // then distributed to the target in place. If the highest frequency is invalid,
            // nothing changes.
            Frequency highest = this.highestFrequencyInCollection(false);

            if (highest.isValid())
            {
                if (highest.isWeekly())
                {
                    if ( this.hasWeeklyVariants() || this.hasRegularFrequency() )
                    {
                        highest = new Frequency(Frequency.FrequencyCode.DAILY);
                    }
                }
                else if (highest.isWeekDay())
                {
                    highest = new Frequency(Frequency.FrequencyCode.DAILY);
                }

                foreach (Timeseries ts in this.series)
                {
                    ts.distributeTo(highest);
                }
            }
        }

        public void setGALTAVEXBankName(BankList blist)
        {
            if (this.count() > 0)
            {
                // The try wraps the whole loop, so an exception in one series stops the remaining
                // ones from being processed, while earlier series keep their changes.
                try
                {
                    foreach (Timeseries ts in this.series)
                    {
                        ts.setGALTAVEXBankName(blist);
                    }
                }
                catch
                {
                }
            }
        }

        public void adjustDates()
        {
            if (this.count() > 0)
            {
                // As in setGALTAVEXBankName, one exception ends the loop and the series already
                // adjusted stay adjusted.
                try
                {
                    foreach (Timeseries ts in this.series)
                    {
                        ts.adjustDates();
                    }
                }
                catch
                {
                }
            }
        }

        /// <summary>
        /// calculate the earliest start date
        /// </summary>
        public CalendarDate EarliestStartDate()
        {
            // Combines the per-frequency earliest starts over all known frequencies and returns
            // the earliest of them, compared with isEarlierThan across frequencies, as a
            // CalendarDate. The result is null when no series has a loaded start.
            TimeseriesDate cal = null;

            Frequencies fqs = Frequency.frequencies();
            TimeseriesDate dcal;
            foreach (Frequency f in fqs)
            {
                dcal = this.earliestStartDate(f);
                if (dcal != null)
                {
                    if (cal == null)
                    {
                        cal = dcal;
                    }
                    else if (dcal.isEarlierThan(cal))
                    {
                        cal = dcal;
                    }
                }
            }
            if (cal != null)
            {
               return (cal.toCalendarDate());
            }
            return (null);
        }

        /// <summary>
        /// Uses the start dates stored in metadata attributes instead of the loaded data, so the
        /// result reflects what is available rather than what is loaded. Series without attributes
        /// are skipped, and an empty collection returns null.
        /// </summary>
        public CalendarDate EarliestAvailableStartDate()
        {
            CalendarDate cal = null;            

            if (this.count() > 0)
            {
                CalendarDate d;
                foreach (Timeseries ts in this.series)
                {
                    if (ts.metadata != null && ts.metadata.attributes != null)
                    {
                        d = new CalendarDate(ts.metadata.attributes.startDate);
                        if (d != null)
                        {
                            if (cal == null)
                            {
                                cal = d; 
                            }
                            else if (d.isEarlierThan(cal))
                            {
                                cal = d;
                            }
                        }
                    }
                }
            }
            return (cal);
        }

        /// <summary>
        /// calculate the latest end date
        /// </summary>
        public CalendarDate LatestEndDate()
        {
            // Latest of the per-frequency latest ends over all known frequencies, converted to a
            // CalendarDate, or null when no series has a loaded end.
            TimeseriesDate cal = null;

            Frequencies fqs = Frequency.frequencies();
            TimeseriesDate dcal;
            foreach (Frequency f in fqs)
            {
                dcal = this.latestEndDate(f);
                if (dcal != null)
                {
                    if (cal == null)
                    {
                        cal = dcal;
                    }
                    else if (dcal.isLaterThan(cal))
                    {
                        cal = dcal;
                    }
                }
            }
            if (cal != null)
            {
                return (cal.toCalendarDate());
            }
            return (null);
        }

        /// <summary>
        /// Latest attribute end date across series with attributes, independent of the loaded data;
        /// an empty collection returns null.
        /// </summary>
        public CalendarDate LatestAvailableEndDate()
        {
            CalendarDate cal = null;

            if (this.count() > 0)
            {
                CalendarDate d;
                foreach (Timeseries ts in this.series)
                {
                    if (ts.metadata != null && ts.metadata.attributes != null)
                    {
                        d = new CalendarDate(ts.metadata.attributes.endDate);
                        if (d != null)
                        {
                            if (cal == null)
                            {
                                cal = d;
                            }
                            else if (d.isLaterThan(cal))
                            {
                                cal = d;
                            }
                        }
                    }
                }
            }
            return (cal);
        }

        /// <summary>
        /// Adjust all start dates... extend date ranges if need be...
        /// typically called when dealing with a datespan plus modified 
        /// start date time span (e.g., one year without changes)
        /// </summary>
        public void AdjustStartDateSpan(TimeseriesDate start)
        {
            // Shortens each series so that only the last span-worth of observations remains, by
            // moving its start forward while keeping its end. The span's Number is negated, so a
            // backward span with a negative Number becomes a positive count, num. Only the units
            // matching a series' frequency family act on it.
            if (start != null && start is DateSpan)
            {
                DateSpan ds = null;
                if (start is DateSpan)
                {
                    ds = (DateSpan)start;
                }
                else
                {
                    ds = ((TodaySpan)start).datespan;
                }

                #region Do date units of period... thus need to know periodicity
                //
                // Do date units of period... thus need to know periodicity
                //
                bool canDoIt1 = false;
                // Periods, quarters and months are converted into a number of periods of each
                // regular series' own frequency, p_num, using periodsPerYear.
                if (ds.Units == DateSpan.TimeUnits.Periods ||
                    ds.Units == DateSpan.TimeUnits.Quarters ||
                    ds.Units == DateSpan.TimeUnits.Months)
                {
                    canDoIt1 = true;
                }
                if (canDoIt1)
                {
                    int num = -ds.Number;

                    if (this.count() > 0)
                    {
                        foreach (Timeseries ts in this.series)
                        {
                            if (ts.data != null && ts.data.vector != null && ts.data.vector.interval != null)
                            {
                                Frequency f = ts.data.vector.interval.frequency;
                                if (f != null && f.isRegular())
                                {
                                    int ppy = f.periodsPerYear();

                                    int p_num = 0;
                                    if (ds.Units == DateSpan.TimeUnits.Periods)
                                    {
                                        // Example: Periods with num 2 on a monthly series gives
                                        // p_num = 12 * 2 = 24.
                                        p_num = ppy * num;
                                    }
                                    if (ds.Units == DateSpan.TimeUnits.Quarters)
                                    {
                                        if (ppy == 4 || ppy == 12 || ppy == 2 || ppy == 6 || ppy == 24)
                                        {
                                            // Example: Quarters with num 8 on a quarterly series
                                            // gives (4 * 8) / 4 = 8, and on a monthly series gives
                                            // (12 * 8) / 4 = 24.
                                            p_num = (ppy * num) / 4;
                                        }
                                        else if (ppy == 1)
                                        {
                                            // Integer division rounds up to whole years here:
                                            // Quarters with num 5 on an annual series gives 1 + 4
                                            // / 4 = 2.
                                            p_num = 1 + (num - 1) / 4;
                                        }
                                    }
                                    if (ds.Units == DateSpan.TimeUnits.Months)
                                    {
                                        if (ppy == 12 || ppy == 6 || ppy == 2 || ppy == 24)
                                        {
                                            // Example: Months with num 18 on a semiannual series
                                            // (2 per year) gives (2 * 18) / 12 = 3, with integer
                                            // division truncating.
                                            p_num = (ppy * num) / 12;
                                        }
                                        else if (ppy == 1)
                                        {
                                            // Example: Months with num 18 on an annual series
                                            // gives 1 + 17 / 12 = 2.
                                            p_num = 1 + (num - 1) / 12;
                                        }
                                        else if (ppy == 4)
                                        {
                                            // Example: Months with num 7 on a quarterly series
                                            // gives 1 + 6 / 3 = 3.
                                            p_num = 1 + (num - 1) / 3;
                                        }
                                    }

                                    if ( ts.data.vector != null )
                                    {
                                        int sz = ts.data.vector.size();
                                        // Only shortens: a series that already has p_num or fewer
                                        // values keeps its range. Other frequencies per year leave
                                        // p_num at 0, which keeps only the end period.
                                        if (sz > p_num)
                                        {
                                            CalendarDate d1 = (CalendarDate)ts.data.vector.interval.start;
                                            PeriodicDate pd1 = d1.toPeriodicDate(ts.data.vector.interval.frequency);
                                            // Example: a quarterly series with 30 values and p_num
                                            // 8 moves its start forward 22 periods, leaving the
                                            // last 8 observations. The cast above requires the
                                            // interval start to be a CalendarDate.
                                            int plus_val = sz - p_num;
                                            pd1.advancePeriods(plus_val);
                                            d1 = pd1.toCalendarDate();

                                            ts.setDateRange(d1, ts.data.vector.interval.end);
                                        }
                                    }
                                }
                            }
                        }
                    }
                }
                #endregion
 
                #region ... weekly

                // week ones
                //
                bool canDoIt2 = false;
                if (ds.Units == DateSpan.TimeUnits.Weeks)
                {
                    canDoIt2 = true;
                }

                if (canDoIt2)
                {
                    // Weekly series move their start forward by whole weeks. Example: Number -10
                    // on a 52-value series advances the start by 7 * 42 = 294 days, leaving the
                    // last 10 weeks.
                    int wk_num = -ds.Number;

                    if (this.count() > 0)
                    {
                        foreach (Timeseries ts in this.series)
                        {
                            if (ts.data != null && ts.data.vector != null && ts.data.vector.interval != null)
                            {
                                Frequency f = ts.data.vector.interval.frequency;

                                if (f != null && f.isWeekly())
                                {
                                    int sz = ts.data.vector.size();
                                    if (sz > wk_num)
                                    {
                                        // The start is copied before advancing so the interval's
                                        // own start object is not changed before setDateRange is
                                        // called.
                                        CalendarDate d1 = (CalendarDate)((CalendarDate)ts.data.vector.interval.start).copy();
                                        d1.advance(7 * (sz - wk_num));

                                        ts.setDateRange(d1, ts.data.vector.interval.end);
                                    }
                                }
                            }
                        }
                    }
                }
                #endregion

                #region ... daily

                // daily ones
                //
                bool canDoIt3 = false;
                if (ds.Units == DateSpan.TimeUnits.Days)
                {
                    canDoIt3 = true;
                }
                if (canDoIt3)
                {
                    // Daily series advance their start by sz - d_num calendar days. Example: 100
                    // values with Number -30 moves the start 70 days forward; only series with
                    // more than d_num values change.
                    int d_num = -ds.Number;

                    if (this.count() > 0)
                    {
                        foreach (Timeseries ts in this.series)
                        {
                            if (ts.data != null && ts.data.vector != null && ts.data.vector.interval != null)
                            {
                                Frequency f = ts.data.vector.interval.frequency;
                                if (f != null && f.isDaily())
                                {
                                    int sz = ts.data.vector.size();
                                    if (sz > d_num)
                                    {
                                        CalendarDate d1 = (CalendarDate)((CalendarDate)ts.data.vector.interval.start).copy();
                                        d1.advance(sz - d_num);

                                        ts.setDateRange(d1, ts.data.vector.interval.end);
                                    }
                                }
                            }
                        }
                    }
                }
                #endregion

            }
        }

        /// <summary>
        /// look for formulas (think for the insight legacy system)
        /// </summary>
        public bool anyFormulas()
        {
            // True if any entry is a TimeseriesFormula; the loop does not stop at the first one,
            // so the whole list is always scanned.
            bool retval = false;

            if (this.count() > 0)
            {
                foreach (Timeseries ts in this.series)
                {
                    if (ts is TimeseriesFormula)
                    {
                        retval = true;
                    }
                }
            }
            return (retval);
        }

        /// <summary>
        /// Sum the weights of the timeseries in this collection
        /// </summary>
        private double __total_weight()
        {
            // Sums the weights of included series, skipping NaN weights; series that are excluded
            // or have no metadata add nothing. Example: included weights 2, NaN and 3 plus an
            // excluded 5 give 5. CompositeIndex divides by this total.
            double tot = 0;

            if (this.count() > 0)
            {
                foreach (Timeseries ts in series)
                {
                    if (ts.metadata != null && ts.metadata.included)
                    {
                        if (!double.IsNaN(ts.metadata.weight))
                        {
                            tot += ts.metadata.weight;
                        }
                    }
                }
            }
            return (tot);
        }

        /// <summary>
        /// Calculate a composite index based on the values and weights
        /// of the timeseries in this collection.
        /// 
        /// The assumption is that the timeseries in this collection
        /// are of the same frequency and have been adjusted to the
        /// same date ranges.
        /// 
        /// A new timeseries is returned.
        /// </summary>
        public Timeseries CompositeIndex()
        {
            // Requires a common loaded frequency. The result covers the earliest start to the
            // latest end among series of that frequency and is prefilled with NaN, so periods that
            // are never computed stay missing.
            Timeseries cat = new Timeseries();

            if (this.count() > 0)
            {
                Frequency cf = commonLoadedFrequency();
                if (cf != null)
                {
                    TimeseriesDate dcfrom = this.earliestStartDate(cf);
                    TimeseriesDate dcto = this.latestEndDate(cf);

                    Interval newInterval = new Interval(cf, dcfrom, dcto);

                    cat.data.vector.interval = newInterval;
                    cat.data.vector.setSize(newInterval.size());
                    cat.data.vector.fillWith(double.NaN);

                    double denom = this.__total_weight();

                    // A total weight of zero or less leaves every value NaN but still marks the
                    // series as an index below.
                    if (denom > 0)
                    {
                        TimeseriesDate d1 = dcfrom.copy();
                        PeriodicDate pstart = (PeriodicDate)d1.toPeriodicDate(cf);

                        // i runs from 1 to the interval size and writes to index i - 1, while
                        // pstart walks forward one period per step from the combined start. Each
                        // series is read at pstart by date, so series with different ranges line
                        // up.
                        for (int i = 1; i <= newInterval.size(); i++)
                        {
                            double sum = double.NaN;
                            bool anyNA = false;

                            foreach (Timeseries ts in this.series)
                            {
                                if (ts.metadata != null && ts.metadata.included)
                                {
                                    double w = ts.metadata.weight;
                                    // Series with a zero or NaN weight are skipped entirely, so
                                    // their missing values do not blank the period.
                                    if (!double.IsNaN(w) && w != 0)
                                    {
                                        double val = ts.ValueAt(pstart);
                                        if (!double.IsNaN(val))
                                        {
                                            if (double.IsNaN(sum))
                                            {
                                                sum = 0;
                                            }
                                            // Weights are normalized by the total. Example:
                                            // weights 2 and 3 (total 5) with values 10 and 20 give
                                            // 10 * 0.4 + 20 * 0.6 = 16.
                                            sum += (val * (w / denom));
                                        }
                                        else
                                        {
                                            anyNA = true;
                                        }
                                    }
                                }
                            }

                            // If any weighted, included series is missing at this period, the
                            // composite stays NaN there rather than using a partial sum.
                            if ( !anyNA )
                            {
                                cat.data.vector.values[i - 1] = sum;
                            }

                            pstart.advanceOnePeriod();
                        }
                    }

                    // The result is tagged with formula "index" whenever a common frequency
                    // exists, including when all values stayed NaN.
                    cat.metadata.Formula = "index";
                }
                else
                {
                    // Without a common loaded frequency an empty series is returned, flagged as
                    // failed; an empty collection instead returns an unflagged, empty new
                    // Timeseries.
                    cat.metadata.fnOK = false;
                    cat.metadata.fnFailure = "no common frequency";
                }
            }
            return (cat);
        }

        public TimeseriesCollection ConvertAverage(Frequency frequency)
        {
            TimeseriesCollection tsc = new TimeseriesCollection();

            if (this.count() > 0 && frequency != null)
            {
                // The options carry only the target frequency, with no start or end, and each
                // clone gets the "ConvertAverage" function applied. The returned collection holds
                // the converted clones, and the originals are unchanged.
                TimeseriesOptions tso = new TimeseriesOptions();
                tso.interval = new Interval(frequency, (TimeseriesDate)null, (TimeseriesDate)null);
                foreach ( Timeseries cat in series )
                {
                    Timeseries t2 = (Timeseries) cat.Clone();
                    t2.applyFunction("ConvertAverage", tso);
                    tsc.add(t2);
                }
            }

            return (tsc);
        }

        public DateTime EarliestDataEdge()
        {
            // DateTime.MinValue means both "not set" for a series and "none found" for the result;
            // among the set HistoricalEdge values, the earliest is returned.
            DateTime d = DateTime.MinValue;

            if (this.series != null)
            {
                DateTime d2;
                foreach (Timeseries ts in series)
                {
                    if (ts.metadata != null && ts.metadata.attributes != null)
                    {
                        d2 = ts.metadata.attributes.HistoricalEdge;
                        if (d2 != DateTime.MinValue)
                        {
                            if (d == DateTime.MinValue)
                            {
                                d = d2;
                            }
                            else if (d2 < d)
                            {
                                d = d2;
                            }
                        }
                    }
                }
            }
            return (d);
        }

    }
}
