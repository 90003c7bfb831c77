/*
 * Resamples an array of doubles from the frequency of one Interval to that of another. A caller
 * sets the source interval and values, the target interval and a ConversionMethod through the
 * properties, then calls go(). go() checks the inputs and compares the two frequencies: a
 * higher-frequency source is aggregated, a lower-frequency source is handed to distribute(), and
 * equal frequencies are shifted into place by align(). Regular pairs are aggregated over
 * fixed-size windows in convertPeriod, while daily, weekly and weekday sources are grouped by
 * walking calendar dates. Each group is reduced with a TimeseriesDataVector, and results land in
 * targetValues with NaN for periods that get no value.
 */
namespace LANBEFEN.Analytics {

	using System;

	using LANBEFEN.Timeseries;
	using LANBEFEN.Timeseries.Utility;


public class FrequencyConverter
{
	/* private member variables */
	Interval m_SourceInterval ;
	/// <summary>
	/// Input data, read by index alongside m_SourceInterval; the bimonthly-to-quarterly path
	/// replaces this array with one twice as long before aggregating.
	/// </summary>
	double[]	m_SourceValues ;
	/// <summary>
	/// Defines the output frequency and, on the irregular and equal-frequency paths, the number of
	/// output periods through size().
	/// </summary>
	Interval	m_TargetInterval ;
	/// <summary>
	/// Output of go(); every conversion path assigns a freshly allocated array here rather than
	/// filling one supplied by the caller.
	/// </summary>
	double[]	m_TargetValues ;
	/// <summary>
	/// Selects the reduction applied to each group of source values; Unspecified falls through
	/// every switch, so each output period comes out NaN.
	/// </summary>
	FrequencyConversion.ConversionMethod
		m_Method ;
	/// <summary>
	/// Stored and exposed but not read by any conversion shown here.
	/// </summary>
	FrequencyConversion.InterpolationMethod
		m_Interpolation ;

	/// <summary>
	/// Puts every field into the empty state, so go() throws until both intervals and the source
	/// values have been set.
	/// </summary>
	private void default_initialization() {
		m_SourceInterval = null;
		m_SourceValues = null;
		m_TargetInterval = null;
		m_TargetValues = null;
		m_Method = FrequencyConversion.ConversionMethod.Unspecified;
		m_Interpolation = FrequencyConversion.InterpolationMethod.Unspecified;
	}


	/* Constructors */
	public FrequencyConverter() {
		// Leaves the converter empty; the properties must be set before go() is called.
		default_initialization();
	}

	/* Property declarations */
	public Interval sourceInterval {
		get {
			return m_SourceInterval;
		}
		set {
			this.m_SourceInterval = value;
		}
	}
	public double[] sourceValues {
		get {
			return m_SourceValues;
		}
		set {
			this.m_SourceValues = value;
		}
	}

	public Interval targetInterval {
		get {
			return m_TargetInterval;
		}
		set {
			this.m_TargetInterval = value;
		}
	}
	/// <summary>
	/// Holds the last result of go(); reading it before go() returns null.
	/// </summary>
	public double[] targetValues {
		get {
			return m_TargetValues;
		}
		set {
			this.m_TargetValues = value;
		}
	}

	public FrequencyConversion.ConversionMethod method {
		get {
			return m_Method;
		}
		set {
			this.m_Method = value;
		}
	}

	public FrequencyConversion.InterpolationMethod interpolation {
		get {
			return m_Interpolation;
		}
		set {
			this.m_Interpolation = value;
		}
	}

	/* Member function declarations */
	public void go() {
		// The null and validity checks run in this order, so the first missing piece is the one
		// reported. Only the equal-frequency path sizes targetValues here; convert() and
		// distribute() allocate their own arrays. Example: monthly source to quarterly target
		// takes convert(), quarterly to monthly takes distribute(), and monthly to monthly
		// allocates targetInterval.size() slots and calls align().
		if (sourceInterval == null) {
			throw( new TimeseriesException("Frequency Converter: source interval is null.") );
		}
		if (targetInterval == null) {
			throw( new TimeseriesException("Frequency Converter: target interval is null.") );
		}
		if (sourceValues == null) {
			throw( new TimeseriesException("Frequency Converter: source values is null.") );
		}
		if (!sourceInterval.isValid()) {
			throw( new TimeseriesException("Frequency Converter: source interval is not valid.") );
		}
		if (!targetInterval.isValid()) {
			throw( new TimeseriesException("Frequency Converter: target interval is not valid.") );
		}
		if (sourceInterval.isHigherFrequency(targetInterval) ) {
			convert();
			return;
		}
		if (sourceInterval.isLowerFrequency(targetInterval) ) {
			distribute();
			return;
		}
		this.targetValues = new double[targetInterval.size()];
		align();
	}

	private void distribute() {
		if (sourceInterval.frequency.isRegular() && targetInterval.frequency.isRegular()) {
			distributeRegularFrequencies();
		} else {
			distributeIrregularFrequencies();
		}

	}


	private void distributeRegularFrequencies() {
		int
			size,
			period;
		double
			value;
		Interval
			i = (Interval)this.sourceInterval.copy();

		i.newFrequency(this.targetInterval.frequency);
		size = i.size();
		if (size > 0) {
			this.targetValues = new double[size];
			for (period = 0; period < size; period++) {
				value = Double.NaN;
				if (Double.IsNaN(value)) {
					this.targetValues[period] = Double.NaN;
				} else {
					this.targetValues[period] = value;
				}
			}
		}
	}

	private void distributeIrregularFrequencies() {
		throw( new TimeseriesException("Interpolate to irregular frequencies - not implemented yet") );
	}

	/// <summary>
	/// Regular pairs go through convertRegularFrequencies. A bimonthly source headed for a
	/// quarterly target is first expanded by sourceBM2M, so the windowing that follows works on a
	/// frequency with a whole number of source periods per quarter.
	/// </summary>
	private void convert() {
		if (sourceInterval.frequency.isRegular() && targetInterval.frequency.isRegular()) {
			if (sourceInterval.frequency.isBiMonthly() && targetInterval.frequency.isQuarterly()) { sourceBM2M(); }
			convertRegularFrequencies();
		} else {
			convertIrregularFrequencies();
		}
	}

	/// <summary>
	/// Doubles the source so that each value fills two consecutive slots, and overwrites the
	/// frequency code on the source interval object itself, which the caller can see after go()
	/// returns. With Total, each half carries half the value so the two still sum to the original:
	/// 10 becomes 5 and 5. Other methods keep 10 and 10. A NaN input yields two NaNs.
	/// </summary>
	private void sourceBM2M() {
		this.sourceInterval.frequency.code = 6;
		int len1 = this.sourceValues.Length;
		int len2 = 2*len1;
		double[] array = new double[len2];
		double val;
		for (int n=0 ; n<len1; n++) {
			val = this.sourceValues[n];
			if (Double.IsNaN(val)) {
				array[2*n] = Double.NaN;
				array[2*n+1] = Double.NaN;
			} else {
				if (this.method == FrequencyConversion.ConversionMethod.Total) {
					val *= 0.5;
				}
				array[2*n] = val;
				array[2*n+1] = val;
			}
		}
		this.sourceValues = array;
	}

	/// <summary>
	/// Builds the window of source values for target period n (1-based) and reduces it with the
	/// chosen method. The window length is the integer ratio of periods per year: monthly to
	/// quarterly gives 12/4 = 3. Slots that stay NaN are padding for source values that fall
	/// outside the array.
	/// </summary>
	private double convertPeriod(int n, bool first_or_last) {
		double
			value = Double.NaN;

		double[]
			array;
		// the number of source period per target period
		int
			per_per_yr_s = this.sourceInterval.frequency.periodsPerYear(),
			per_per_yr_t = this.targetInterval.frequency.periodsPerYear(),
			period,
			n_overlap,
			prs,
			prt;

		// Integer division, so the window size is exact only when the source frequency divides the
		// target frequency evenly.
		n_overlap = per_per_yr_s/per_per_yr_t;

		array = new double[n_overlap];

		for (period = 0; period<n_overlap; period++) {
			array[period] = Double.NaN;
		}
		int
			Moffset = 1 - this.sourceInterval.getStartPeriod(),
			sw;

		// C# % keeps the sign of the dividend, so Moffset lies between -(n_overlap-1) and 0. For a
		// window of 3 and a source start period of 1, Moffset is 0. For start period 2, 1-2 = -1
		// gives -1. For start period 3 it gives -2. For start period 4, -3 % 3 gives 0.
		Moffset %= n_overlap;
		// First source index of the window. With n_overlap 3 and Moffset -1, target period 1
		// starts at index -1 and period 2 starts at index 2, so the first window covers indices
		// -1, 0 and 1.
		prs = n_overlap*(n-1) + Moffset;
		sw = 0;
		double val;
		// Indices before 0 or past the end are skipped rather than stored, and kept values are
		// packed from slot 0 by sw. In the example above the window holds source[0] and source[1]
		// followed by one NaN, and sw is 2.
		for (prt = prs; (prt-prs)<=(n_overlap-1); prt++) {
			if (0<=prt && prt < this.sourceValues.Length) {
				val = this.sourceValues[prt];
					array[sw] = val;
					sw++;
			}
		}
		// The flag is forwarded to total() only for the first or last target period, and only when
		// that window was short. A full edge window (sw == n_overlap) is totalled like any
		// interior one.
		bool use_missing = first_or_last;
		if (use_missing && sw == n_overlap)
			use_missing = false;

		// A window that touches no source index (sw == 0) returns NaN without calling any
		// reduction.
		if (sw>0) {
			TimeseriesDataVector
				tsdv = new TimeseriesDataVector();

			tsdv.values = array;
			// Total is the only method that receives the short-window flag. Unspecified and any
			// unlisted value leave the result at NaN.
			switch (this.method) {
				case FrequencyConversion.ConversionMethod.Unspecified:
					break;
				case FrequencyConversion.ConversionMethod.Average:
					value = tsdv.average();
					break;
				case FrequencyConversion.ConversionMethod.First:
					value = tsdv.first();
					break;
				case FrequencyConversion.ConversionMethod.Last:
					value = tsdv.last();
					break;
				case FrequencyConversion.ConversionMethod.Maximum:
					value = tsdv.maximum();
					break;
				case FrequencyConversion.ConversionMethod.Minimum:
					value = tsdv.minimum();
                    break;
				case FrequencyConversion.ConversionMethod.Range:
					value = tsdv.range();
					break;
				case FrequencyConversion.ConversionMethod.Spread:
					value = tsdv.spread();
					break;
				case FrequencyConversion.ConversionMethod.Total:
					value = tsdv.total(use_missing);
					break;
			default:
				break;
			}
		}
		return value;
	}

	/// <summary>
	/// Copies values between same-frequency series by index. targ runs 1-based over the target, and
	/// the matching source position is targ - offset. Example: with offset 2, targets 1 and 2 map
	/// to source positions -1 and 0 and become NaN, and target 3 takes source[0]. Positions past
	/// the end of the source also give NaN. An empty source or target leaves targetValues
	/// unchanged.
	/// </summary>
	private void align() {
		int
			src,
			targ,
			sz,
			offset,
			tsz,
			ssz;

		src = 0;
		targ = 0;
		tsz = this.targetValues.Length;
		ssz = this.sourceValues.Length;
		if (tsz>0 && ssz>0) {
			// The shift between the two start dates in periods of the shared frequency, as
			// reported by Interval. Its sign decides whether the target starts before or after the
			// source.
			offset = this.targetInterval.startDateOffset(this.sourceInterval);
			while (targ < tsz) {
				targ++;
				src = targ - offset;
				if (src>0 && src <= ssz) {
					this.targetValues[targ-1] = this.sourceValues[src-1];
				} else {
					this.targetValues[targ-1] = Double.NaN;
				}
			}
		}
	}


	/// <summary>
	/// The output length comes from the source span re-expressed in the target frequency, not from
	/// targetInterval.size(). Output period p is filled from window p+1 of convertPeriod.
	/// </summary>
	private void convertRegularFrequencies() {
		int
			size,
			period;
		double
			value;
		Interval
			i = (Interval)this.sourceInterval.copy();
		bool first_or_last;

		// Works on a copy so that converting the span does not change sourceInterval.
		i.newFrequency(this.targetInterval.frequency);
		size = i.size();
		if (size > 0) {
			this.targetValues = new double[size];

			for (period = 0; period < size; period++) {
				// Marks the first and last output periods, which are the ones whose windows can
				// run off either end of the source. When size is 1, the single period is both.
				first_or_last = false;
				if (period==0 || period==(size-1))
					first_or_last = true;
				value = this.convertPeriod(period+1, first_or_last);
				if (Double.IsNaN(value)) {
					this.targetValues[period] = Double.NaN;
				} else {
					this.targetValues[period] = value;
				}
			}
		}
	}

	/// <summary>
	/// Chooses a calendar-walking routine by source and target frequency. The copied interval's
	/// size serves only as a gate: each routine sizes its output from targetInterval.size(). Any
	/// pair not listed throws a TimeseriesException, as does a source that is not daily, weekly or
	/// weekday.
	/// </summary>
	private void convertIrregularFrequencies() {
		int
			size,
			period;
		double
			value;
		Interval
			i = (Interval)this.sourceInterval.copy();

		i.newFrequency(this.targetInterval.frequency);
		size = i.size();
		if (size>0) {
			if (this.sourceInterval.frequency.isDaily()) {
				if (this.targetInterval.frequency.isWeekly()) {
					this.dailyToWeekly();
				} else if (this.targetInterval.frequency.isMonthly()) {
					this.dailyToMonthly();
				} else if (this.targetInterval.frequency.isQuarterly()) {
					this.dailyToQuarterly();
				} else if (this.targetInterval.frequency.isAnnual()) {
					this.dailyToAnnual();
				} else if (this.targetInterval.frequency.isWeekDay()) {
					this.dailyToWeekDay();
				} else {
					throw(new TimeseriesException("Frequency Converter: unsupported frequency conversion") );
				}

			} else if (this.sourceInterval.frequency.isWeekly()) {
				if (this.targetInterval.frequency.isMonthly()) {
					this.weeklyToMonthly();
				} else if (this.targetInterval.frequency.isQuarterly()) {
					this.weeklyToQuarterly();
				} else if (this.targetInterval.frequency.isAnnual()) {
					this.weeklyToAnnual();
				} else {
					throw(new TimeseriesException("Frequency Converter: unsupported frequency conversion") );
				}

			} else if (this.sourceInterval.frequency.isWeekDay()) {
				if (this.targetInterval.frequency.isMonthly()) {
					this.weekdayToMonthly();
				} else if (this.targetInterval.frequency.isAnnual()) {
					this.weekdayToAnnual();
				} else if (this.targetInterval.frequency.isQuarterly()) {
					this.weekdayToQuarterly();
				} else if (this.targetInterval.frequency.isWeekly()) {
					this.weekdayToWeekly();
				} else {
					throw(new TimeseriesException("Frequency Converter: unsupported frequency conversion") );
				}

			} else {
				throw(new TimeseriesException("Frequency Converter: unsupported frequency conversion.") );
			}
		}
	}

	/// <summary>
	/// Drops values whose date has a day-of-week number outside 1 through 5, walking one calendar
	/// day per source value from the start date. The output is as long as the number of values
	/// kept. Example: 7 consecutive days in which 5 have dow 1 to 5 yield 5 values, in source
	/// order.
	/// </summary>
	private void dailyToWeekDay () {
		CalendarDate
			start_date = sourceInterval.start.toCalendarDate();
		double[]
			src_array = sourceValues;
		int
			dow = start_date.dow(),
			src_n;

		src_n = src_array.Length;
		double[]
			dst_array = new double[src_n];
		int n;
		for (n = 0; n < src_n; n++)
			dst_array[n] = Double.NaN;
		bool loopover = false;
		int
			src_n1 = 0,
			dst_n1 = 0;
		do {
			double val = src_array[src_n1];
			src_n1++;
			// start_date is advanced one day per source value, so position in the array and
			// calendar date stay in step.
			if (dow > 0 && dow < 6) {
				dst_array[dst_n1] = val;
				dst_n1++;
			}
			start_date.advance(1);
			dow = start_date.dow();
			if (src_n1>=src_n)
				loopover = true;
		} while (false == loopover);

		// dst_array was sized for the worst case of keeping everything, so only the first dst_n1
		// entries are copied out.
		this.targetValues = new double[dst_n1];
		for (int m=0; m<dst_n1; m++) {
			this.targetValues[m] = dst_array[m];
		}
	}

	/// <summary>
	/// Groups five consecutive source values per output week. The first window is placed so that it
	/// ends on the target frequency's day of week, and each later window follows directly after the
	/// previous one. Output length is targetInterval.size(). Once the source runs out, windows hold
	/// only NaN.
	/// </summary>
	private void weekdayToWeekly() {
		CalendarDate
			start_date = this.sourceInterval.start.toCalendarDate(),
			end_date = this.sourceInterval.end.toCalendarDate();

		int
			i_dow_start = start_date.dow(),
			i_dow_end = end_date.dow();

		int
			tgt_dow = this.targetInterval.frequency.dow(),
			src_n,
			tgt_n,
			n,
			n1,
			n2,
			shift;
		bool
			loop_complete;

		src_n = this.sourceValues.Length;
		tgt_n = this.targetInterval.size();
		this.targetValues = new double[tgt_n];
		for (n = 0; n < tgt_n; n++) {
			this.targetValues[n] = Double.NaN;
		}
		loop_complete = false;
		n1 = 0;
		n2 = 0;
		// Example: target dow 5 and start dow 1 give 5 - 1 - 4 = 0, so week 1 is source 0 to 4.
		// Target dow 3 and start dow 1 give -2, so week 1 is two NaN pads followed by source 0 to
		// 2. Target dow 2 and start dow 4 take the other branch: 2 - 4 + 1 = -1.
		if ((tgt_dow - i_dow_start) >= 0) {
			n1 = tgt_dow - i_dow_start - 4;
		} else {
			n1 = tgt_dow - i_dow_start + 1;
		}
		double[] array = new double[5];
		double val_of_period = 0.0;
		TimeseriesDataVector tdv = new TimeseriesDataVector();
		// n1 carries over from one pass to the next, so week k reads the five indices after week
		// k-1. The scratch array is fully overwritten each pass.
		do {
			for (n=0; n<5; n++) {
				if (n1<0 || n1>=src_n) {
					array[n] = Double.NaN;
				} else if (Double.IsNaN(this.sourceValues[n1])) {
					array[n] = Double.NaN;
				} else {
					array[n] = this.sourceValues[n1];
				}
				n1++;
			}
			// calculate value of the period
			tdv.values = array;
			val_of_period = Double.NaN;
			switch (this.method) {
				case FrequencyConversion.ConversionMethod.Unspecified:
					break;
				case FrequencyConversion.ConversionMethod.Average:
					val_of_period = tdv.average();
					break;
				case FrequencyConversion.ConversionMethod.Maximum:
					val_of_period = tdv.maximum();
					break;
				case FrequencyConversion.ConversionMethod.Minimum:
					val_of_period = tdv.minimum();
					break;
				case FrequencyConversion.ConversionMethod.Last:
					val_of_period = tdv.last();
					break;
				case FrequencyConversion.ConversionMethod.First:
					val_of_period = tdv.first();
					break;
				case FrequencyConversion.ConversionMethod.Total:
					val_of_period = tdv.total();
					break;
				case FrequencyConversion.ConversionMethod.Range:
					val_of_period = tdv.range();
					break;
				case FrequencyConversion.ConversionMethod.Spread:
					val_of_period = tdv.spread();
					break;
			}
			// Target slots were pre-filled with NaN, so a NaN result simply leaves the slot alone.
			if (!Double.IsNaN(val_of_period))
				this.targetValues[n2] = val_of_period;
			n2++;
			if (n2>=tgt_n)
				loop_complete = true;
		} while (!loop_complete);
	}

	/// <summary>
	/// Same scheme as weekdayToWeekly with seven-value windows. The first window again ends on the
	/// target day of week, and each later week reads the next seven source values.
	/// </summary>
	private void dailyToWeekly() {
		CalendarDate
			start_date = this.sourceInterval.start.toCalendarDate(),
			end_date = this.sourceInterval.end.toCalendarDate();
		int
			i_dow_start = start_date.dow(),
			i_dow_end = end_date.dow();
		int
			tgt_dow = this.targetInterval.frequency.dow(),
			src_n,
			tgt_n,
			n,
			n1, // source index
			n2, // target index
			shift;
		bool
			loop_complete;

		src_n = this.sourceValues.Length;
		tgt_n = this.targetInterval.size();
		this.targetValues = new double[tgt_n];
		for (n = 0; n < tgt_n; n++) {
			this.targetValues[n] = Double.NaN;
		}
		loop_complete = false;
		n1 = 0;
		n2 = 0;
		// Example: target dow 6 and start dow 2 give 6 - 2 - 6 = -2, so week 1 is two NaN pads
		// followed by source 0 to 4. A negative difference such as target 1 and start 3 gives 1 -
		// 3 + 1 = -1.
		if ((tgt_dow - i_dow_start) >= 0) {
			n1 = tgt_dow - i_dow_start - 6;
		} else {
			n1 = tgt_dow - i_dow_start + 1;
		}
		double[] array = new double[7];
		double val_of_period = 0.0;
		TimeseriesDataVector tdv = new TimeseriesDataVector();
		do {
			for (int m=0; m<7; m++) {
				if (n1<0 || n1>=src_n) {
					array[m] = Double.NaN;
				} else if (Double.IsNaN(this.sourceValues[n1])) {
					array[m] = Double.NaN;
				} else {
					array[m] = this.sourceValues[n1];
				}
				n1++;
			}
			// calculate value of the period
			tdv.values = array;
			val_of_period = Double.NaN;
			switch (this.method) {
				case FrequencyConversion.ConversionMethod.Unspecified:
					break;
				case FrequencyConversion.ConversionMethod.Average:
					val_of_period = tdv.average();
					break;
				case FrequencyConversion.ConversionMethod.Maximum:
					val_of_period = tdv.maximum();
					break;
				case FrequencyConversion.ConversionMethod.Minimum:
					val_of_period = tdv.minimum();
					break;
				case FrequencyConversion.ConversionMethod.Last:
					val_of_period = tdv.last();
					break;
				case FrequencyConversion.ConversionMethod.First:
					val_of_period = tdv.first();
					break;
				case FrequencyConversion.ConversionMethod.Total:
					val_of_period = tdv.total();
					break;
				case FrequencyConversion.ConversionMethod.Range:
					val_of_period = tdv.range();
					break;
				case FrequencyConversion.ConversionMethod.Spread:
					val_of_period = tdv.spread();
					break;
			}
			if (!Double.IsNaN(val_of_period))
				this.targetValues[n2] = val_of_period;
			n2++;
			if (n2>=tgt_n)
				loop_complete = true;
		} while (!loop_complete);
	}

	/// <summary>
	/// Groups source values by calendar month. A date cursor starts at the source start date and
	/// moves forward with the source index, skipping the day numbered 6 and the day after it. One
	/// group ends when the cursor's month changes, and output period k holds month k counted from
	/// the start month. Output length is targetInterval.size(); months past the end of the source
	/// come out NaN.
	/// </summary>
	private void weekdayToMonthly() {
		CalendarDate
			curr_date = this.sourceInterval.start.toCalendarDate(),
			end_date = this.sourceInterval.end.toCalendarDate();

		int
			n = this.sourceValues.Length,	// # of valid days in source
			tgt_n = this.targetInterval.size(),	// # of periods in target
			m, mm,
			target_index,
			source_index,
			cur_month;
		bool
			loop_complete;
		double[]
			array = new double[31];

		// Target slots start as NaN and are overwritten only when the method produces a number.
		this.targetValues = new double[tgt_n];
		for (m = 0; m < tgt_n; m++) {
			this.targetValues[m] = Double.NaN;
		}
		loop_complete = false;
		target_index = 0;
		source_index = 0;
		double val_of_period = 0.0;
		TimeseriesDataVector tdv = new TimeseriesDataVector();
		CalendarDate cd = (CalendarDate)curr_date.copy();
		do {
			cur_month = cd.month;
			// The scratch array is cleared for each month, so a month with fewer values leaves NaN
			// in its unused trailing slots.
			for (m = 0; m < 31; m++) {
				array[m] = Double.NaN;
			}
			mm = 0;
			bool same_month = true;
			do {
				if (source_index < 0 || source_index >= n) {
				 	array[mm] = Double.NaN;
				} else if (source_index >= sourceValues.Length) {
					array[mm] = Double.NaN;
				} else if (Double.IsNaN(sourceValues[source_index])) {
					array[mm] = Double.NaN;
				} else {
					array[mm] = sourceValues[source_index];
				}
				source_index++;
				mm++;
				cd.advance(1);
				// The cursor is checked only after a one-day step, so the skip assumes the source
				// lines up with weekdays from the start date. Example: a step that lands on dow 6
				// jumps two more days, so the next value is dated three days after the previous
				// one.
				if (cd.dow() == 6) {
					cd.advance(2);
				}
				// The month test runs after the skip, so a month that ends on the two skipped days
				// closes with its last weekday value.
				if (cur_month != cd.month) {
					same_month = false;
				}
			} while (same_month);
			tdv.values = array;
			val_of_period = Double.NaN;
			switch (this.method) {
				case FrequencyConversion.ConversionMethod.Unspecified:
					break;
				case FrequencyConversion.ConversionMethod.Average:
					val_of_period = tdv.average();
					break;
				case FrequencyConversion.ConversionMethod.Maximum:
					val_of_period = tdv.maximum();
					break;
				case FrequencyConversion.ConversionMethod.Minimum:
					val_of_period = tdv.minimum();
					break;
				case FrequencyConversion.ConversionMethod.Last:
					val_of_period = tdv.last();
					break;
				case FrequencyConversion.ConversionMethod.First:
					val_of_period = tdv.first();
					break;
				case FrequencyConversion.ConversionMethod.Total:
					val_of_period = tdv.total();
					break;
				case FrequencyConversion.ConversionMethod.Range:
					val_of_period = tdv.range();
					break;
				case FrequencyConversion.ConversionMethod.Spread:
					val_of_period = tdv.spread();
					break;
			}
			// Total here is called without the short-window flag used in convertPeriod.
			if (!Double.IsNaN(val_of_period))
				this.targetValues[target_index] = val_of_period;
			target_index++;
			if (target_index>=tgt_n)
				loop_complete = true;
		} while (!loop_complete);
	}

	/// <summary>
	/// Same month grouping as weekdayToMonthly, but every calendar day consumes one source value.
	/// Example: a start date of 15 January puts 17 values (15th to 31st) into the first output
	/// period, then February's days into the second.
	/// </summary>
	private void dailyToMonthly () {
		CalendarDate
			curr_date = this.sourceInterval.start.toCalendarDate(),
			end_date = this.sourceInterval.end.toCalendarDate();

		int
			n = this.sourceValues.Length,	// # of valid days in source
			tgt_n = this.targetInterval.size(),	// # of periods in target
			m, mm,
			target_index,
			source_index,
			cur_month;
		bool
			loop_complete;
		double[]
			array = new double[31];

		this.targetValues = new double[tgt_n];
		for (m = 0; m < tgt_n; m++) {
			this.targetValues[m] = Double.NaN;
		}
		loop_complete = false;
		target_index = 0;
		source_index = 0;
		double val_of_period = 0.0;
		TimeseriesDataVector tdv = new TimeseriesDataVector();
		CalendarDate cd = (CalendarDate)curr_date.copy();
		do {
			cur_month = cd.month;
			for (m = 0; m < 31; m++) {
				array[m] = Double.NaN;
			}
			mm = 0;
			bool same_month = true;
			do {
				if (source_index < 0 || source_index >= n) {
				 	array[mm] = Double.NaN;
				} else if (source_index >= sourceValues.Length) {
					array[mm] = Double.NaN;
				} else if (Double.IsNaN(sourceValues[source_index])) {
					array[mm] = Double.NaN;
				} else {
					array[mm] = sourceValues[source_index];
				}
				source_index++;
				mm++;
				// No days are skipped, so the month changes after at most 31 steps, which matches
				// the scratch array size.
				cd.advance(1);
				if (cur_month != cd.month) {
					same_month = false;
				}
			} while (same_month);
			tdv.values = array;
			val_of_period = Double.NaN;
			switch (this.method) {
				case FrequencyConversion.ConversionMethod.Unspecified:
					break;
				case FrequencyConversion.ConversionMethod.Average:
					val_of_period = tdv.average();
					break;
				case FrequencyConversion.ConversionMethod.Maximum:
					val_of_period = tdv.maximum();
					break;
				case FrequencyConversion.ConversionMethod.Minimum:
					val_of_period = tdv.minimum();
					break;
				case FrequencyConversion.ConversionMethod.Last:
					val_of_period = tdv.last();
					break;
				case FrequencyConversion.ConversionMethod.First:
					val_of_period = tdv.first();
					break;
				case FrequencyConversion.ConversionMethod.Total:
					val_of_period = tdv.total();
					break;
				case FrequencyConversion.ConversionMethod.Range:
					val_of_period = tdv.range();
					break;
				case FrequencyConversion.ConversionMethod.Spread:
					val_of_period = tdv.spread();
					break;
			}
			if (!Double.IsNaN(val_of_period))
				this.targetValues[target_index] = val_of_period;
			target_index++;
			if (target_index>=tgt_n)
				loop_complete = true;
		} while (!loop_complete);
	}

	/// <summary>
	/// Like weekdayToMonthly but grouped by quarter: a quarterly PeriodicDate is rebuilt from the
	/// cursor at each step, and a group ends when its period number changes. The scratch array has
	/// 93 slots for one quarter's values.
	/// </summary>
	private void weekdayToQuarterly () {
		CalendarDate
			curr_date = this.sourceInterval.start.toCalendarDate(),
			end_date = this.sourceInterval.end.toCalendarDate();

		int
			n = this.sourceValues.Length,	// # of valid days in source
			tgt_n = this.targetInterval.size(),	// # of periods in target
			m, mm,
			target_index,
			source_index,
			cur_period;
		bool
			loop_complete;
		double[]
			array = new double[93];
		// Used only to turn the cursor date into a quarter period number for the boundary test.
		PeriodicDate td = new PeriodicDate();
		td.frequency = new Frequency("Q");

		this.targetValues = new double[tgt_n];
		for (m = 0; m < tgt_n; m++) {
			this.targetValues[m] = Double.NaN;
		}
		loop_complete = false;
		target_index = 0;
		source_index = 0;
		double val_of_period = 0.0;
		TimeseriesDataVector tdv = new TimeseriesDataVector();
		CalendarDate cd = (CalendarDate)curr_date.copy();
		do {
			td.fromCalendarDate(cd);
			cur_period = td.period;
			for (m = 0; m < 93; m++) {
				array[m] = Double.NaN;
			}
			mm = 0;
			bool same_month = true;
			do {
				if (source_index < 0 || source_index >= n) {
				 	array[mm] = Double.NaN;
				} else if (Double.IsNaN(sourceValues[source_index])) {
					array[mm] = Double.NaN;
				} else {
					array[mm] = sourceValues[source_index];
				}
				source_index++;
				mm++;
				cd.advance(1);
				if (cd.dow() == 6) {
					cd.advance(2);
				}
				td.fromCalendarDate(cd);
				// Comparing the period alone is enough because consecutive dates always change
				// quarter number when they cross a quarter, including the step from the last
				// quarter of one year into the first of the next.
				if (cur_period != td.period) {
					same_month = false;
				}
			} while (same_month);
			tdv.values = array;
			val_of_period = Double.NaN;
			switch (this.method) {
				case FrequencyConversion.ConversionMethod.Unspecified:
					break;
				case FrequencyConversion.ConversionMethod.Average:
					val_of_period = tdv.average();
					break;
				case FrequencyConversion.ConversionMethod.Maximum:
					val_of_period = tdv.maximum();
					break;
				case FrequencyConversion.ConversionMethod.Minimum:
					val_of_period = tdv.minimum();
					break;
				case FrequencyConversion.ConversionMethod.Last:
					val_of_period = tdv.last();
					break;
				case FrequencyConversion.ConversionMethod.First:
					val_of_period = tdv.first();
					break;
				case FrequencyConversion.ConversionMethod.Total:
					val_of_period = tdv.total();
					break;
				case FrequencyConversion.ConversionMethod.Range:
					val_of_period = tdv.range();
					break;
				case FrequencyConversion.ConversionMethod.Spread:
					val_of_period = tdv.spread();
					break;
			}
			if (!Double.IsNaN(val_of_period))
				this.targetValues[target_index] = val_of_period;
			target_index++;
			if (target_index>=tgt_n)
				loop_complete = true;
		} while (!loop_complete);
	}

	/// <summary>
	/// Quarterly grouping with one source value per calendar day and no skipping. A quarter has at
	/// most 92 days, which fits the 93-slot scratch array.
	/// </summary>
	private void dailyToQuarterly () {
		CalendarDate
			curr_date = this.sourceInterval.start.toCalendarDate(),
			end_date = this.sourceInterval.end.toCalendarDate();

		int
			n = this.sourceValues.Length,	// # of valid days in source
			tgt_n = this.targetInterval.size(),	// # of periods in target
			m, mm,
			target_index,
			source_index,
			cur_period;
		bool
			loop_complete;
		double[]
			array = new double[93];
		PeriodicDate td = new PeriodicDate();
		td.frequency = new Frequency("Q");

		this.targetValues = new double[tgt_n];
		for (m = 0; m < tgt_n; m++) {
			this.targetValues[m] = Double.NaN;
		}
		loop_complete = false;
		target_index = 0;
		source_index = 0;
		double val_of_period = 0.0;
		TimeseriesDataVector tdv = new TimeseriesDataVector();
		CalendarDate cd = (CalendarDate)curr_date.copy();
		do {
			td.fromCalendarDate(cd);
			cur_period = td.period;
			for (m = 0; m < 93; m++) {
				array[m] = Double.NaN;
			}
			mm = 0;
			bool same_month = true;
			do {
				if (source_index < 0 || source_index >= n) {
				 	array[mm] = Double.NaN;
				} else if (Double.IsNaN(sourceValues[source_index])) {
					array[mm] = Double.NaN;
				} else {
					array[mm] = sourceValues[source_index];
				}
				source_index++;
				mm++;
				cd.advance(1);
				td.fromCalendarDate(cd);
				if (cur_period != td.period) {
					same_month = false;
				}
			} while (same_month);
			tdv.values = array;
			val_of_period = Double.NaN;
			switch (this.method) {
				case FrequencyConversion.ConversionMethod.Unspecified:
					break;
				case FrequencyConversion.ConversionMethod.Average:
					val_of_period = tdv.average();
					break;
				case FrequencyConversion.ConversionMethod.Maximum:
					val_of_period = tdv.maximum();
					break;
				case FrequencyConversion.ConversionMethod.Minimum:
					val_of_period = tdv.minimum();
					break;
				case FrequencyConversion.ConversionMethod.Last:
					val_of_period = tdv.last();
					break;
				case FrequencyConversion.ConversionMethod.First:
					val_of_period = tdv.first();
					break;
				case FrequencyConversion.ConversionMethod.Total:
					val_of_period = tdv.total();
					break;
				case FrequencyConversion.ConversionMethod.Range:
					val_of_period = tdv.range();
					break;
				case FrequencyConversion.ConversionMethod.Spread:
					val_of_period = tdv.spread();
					break;
			}
			if (!Double.IsNaN(val_of_period))
				this.targetValues[target_index] = val_of_period;
			target_index++;
			if (target_index>=tgt_n)
				loop_complete = true;
		} while (!loop_complete);
	}

	/// <summary>
	/// Groups weekday values by calendar year, using an annual PeriodicDate and ending a group when
	/// its year changes. The cursor skips the day numbered 6 and the following day as in
	/// weekdayToMonthly, and the scratch array holds 265 values per year.
	/// </summary>
	private void weekdayToAnnual () {
		CalendarDate
			curr_date = this.sourceInterval.start.toCalendarDate(),
			end_date = this.sourceInterval.end.toCalendarDate();

		int
			n = this.sourceValues.Length,	// # of valid days in source
			tgt_n = this.targetInterval.size(),	// # of periods in target
			m, mm,
			target_index,
			source_index,
			cur_period;
		bool
			loop_complete;
		double[]
			array = new double[265];
		PeriodicDate td = new PeriodicDate();
		td.frequency = new Frequency("A");

		this.targetValues = new double[tgt_n];
		for (m = 0; m < tgt_n; m++) {
			this.targetValues[m] = Double.NaN;
		}
		loop_complete = false;
		target_index = 0;
		source_index = 0;
		double val_of_period = 0.0;
		TimeseriesDataVector tdv = new TimeseriesDataVector();
		CalendarDate cd = (CalendarDate)curr_date.copy();
		do {
			td.fromCalendarDate(cd);
			// For annual frequency the year alone identifies the period, so the year is compared
			// instead of the period number.
			cur_period = td.year;
			for (m = 0; m < 265; m++) {
				array[m] = Double.NaN;
			}
			mm = 0;
			bool same_month = true;
			do {
				if (source_index < 0 || source_index >= n) {
				 	array[mm] = Double.NaN;
				} else if (Double.IsNaN(sourceValues[source_index])) {
					array[mm] = Double.NaN;
				} else {
					array[mm] = sourceValues[source_index];
				}
				source_index++;
				mm++;
				cd.advance(1);
				if (cd.dow() == 6) {
					cd.advance(2);
				}
				td.fromCalendarDate(cd);
				if (cur_period != td.year) {
					same_month = false;
				}
			} while (same_month);
			tdv.values = array;
			val_of_period = Double.NaN;
			switch (this.method) {
				case FrequencyConversion.ConversionMethod.Unspecified:
					break;
				case FrequencyConversion.ConversionMethod.Average:
					val_of_period = tdv.average();
					break;
				case FrequencyConversion.ConversionMethod.Maximum:
					val_of_period = tdv.maximum();
					break;
				case FrequencyConversion.ConversionMethod.Minimum:
					val_of_period = tdv.minimum();
					break;
				case FrequencyConversion.ConversionMethod.Last:
					val_of_period = tdv.last();
					break;
				case FrequencyConversion.ConversionMethod.First:
					val_of_period = tdv.first();
					break;
				case FrequencyConversion.ConversionMethod.Total:
					val_of_period = tdv.total();
					break;
				case FrequencyConversion.ConversionMethod.Range:
					val_of_period = tdv.range();
					break;
				case FrequencyConversion.ConversionMethod.Spread:
					val_of_period = tdv.spread();
					break;
			}
			if (!Double.IsNaN(val_of_period))
				this.targetValues[target_index] = val_of_period;
			target_index++;
			if (target_index>=tgt_n)
				loop_complete = true;
		} while (!loop_complete);
	}

	/// <summary>
	/// Groups one value per calendar day by year into a 366-slot scratch array. The first group
	/// runs from the start date to the end of its year, and later groups cover whole years.
	/// </summary>
	private void dailyToAnnual () {
		CalendarDate
			curr_date = this.sourceInterval.start.toCalendarDate(),
			end_date = this.sourceInterval.end.toCalendarDate();

		int
			n = this.sourceValues.Length,	// # of valid days in source
			tgt_n = this.targetInterval.size(),	// # of periods in target
			m, mm,
			target_index,
			source_index,
			cur_period;
		bool
			loop_complete;
		double[]
			array = new double[366];
		PeriodicDate td = new PeriodicDate();
		td.frequency = new Frequency("A");

		this.targetValues = new double[tgt_n];
		for (m = 0; m < tgt_n; m++) {
			this.targetValues[m] = Double.NaN;
		}
		loop_complete = false;
		target_index = 0;
		source_index = 0;
		double val_of_period = 0.0;
		TimeseriesDataVector tdv = new TimeseriesDataVector();
		CalendarDate cd = (CalendarDate)curr_date.copy();
		do {
			td.fromCalendarDate(cd);
			cur_period = td.year;
			for (m = 0; m < 366; m++) {
				array[m] = Double.NaN;
			}
			mm = 0;
			bool same_month = true;
			do {
				if (source_index < 0 || source_index >= n) {
				 	array[mm] = Double.NaN;
				} else if (Double.IsNaN(sourceValues[source_index])) {
					array[mm] = Double.NaN;
				} else {
					array[mm] = sourceValues[source_index];
				}
				source_index++;
				mm++;
				cd.advance(1);
				td.fromCalendarDate(cd);
				// The mm == 366 check also closes a group once all 366 slots are full, which keeps
				// the next write inside the array. In a leap year the year changes on that same
				// step.
				if (cur_period != td.year || mm==366) {
					same_month = false;
				}
			} while (same_month);
			tdv.values = array;
			val_of_period = Double.NaN;
			switch (this.method) {
				case FrequencyConversion.ConversionMethod.Unspecified:
					break;
				case FrequencyConversion.ConversionMethod.Average:
					val_of_period = tdv.average();
					break;
				case FrequencyConversion.ConversionMethod.Maximum:
					val_of_period = tdv.maximum();
					break;
				case FrequencyConversion.ConversionMethod.Minimum:
					val_of_period = tdv.minimum();
					break;
				case FrequencyConversion.ConversionMethod.Last:
					val_of_period = tdv.last();
					break;
				case FrequencyConversion.ConversionMethod.First:
					val_of_period = tdv.first();
					break;
				case FrequencyConversion.ConversionMethod.Total:
					val_of_period = tdv.total();
					break;
				case FrequencyConversion.ConversionMethod.Range:
					val_of_period = tdv.range();
					break;
				case FrequencyConversion.ConversionMethod.Spread:
					val_of_period = tdv.spread();
					break;
			}
			if (!Double.IsNaN(val_of_period))
				this.targetValues[target_index] = val_of_period;
			target_index++;
			if (target_index>=tgt_n)
				loop_complete = true;
		} while (!loop_complete);
	}


	private void weeklyToDaily() {
		int n = this.sourceInterval.size();
		int tgt = 7*n;
		this.targetValues = new double[tgt];
		int t;
		for (t=0; t<tgt; t++)
			this.targetValues[t] = Double.NaN;
		int s = 0;
		t = 0;
		bool loop_over = false;
		do {
			if (Double.IsNaN(this.sourceValues[s])) {
				t += 7;
			} else {
				double val = this.sourceValues[s];
				val /= 7.0;
				for (int i=0; i<7; i++) {
					if (t<tgt) {
						this.targetValues[t] = val;
					}
					t++;
				}
			}
			s++;
			if (s>=this.sourceValues.Length)
				loop_over = true;
		} while (!loop_over);
	}

	/// <summary>
	/// Groups weekly values by the month of each value's date. The cursor starts at the source
	/// start date and moves 7 days per value, and a month closes when the next weekly date falls in
	/// a different month. Example: values dated 3, 10, 17, 24 and 31 January fill all 5 slots, and
	/// the value dated 7 February opens the second period.
	/// </summary>
	private void weeklyToMonthly () {
		CalendarDate
			curr_date = this.sourceInterval.start.toCalendarDate(),
			end_date = this.sourceInterval.end.toCalendarDate();

		int
			n_valid = this.sourceInterval.size(),	// # of periods in source
			tgt_n = this.targetInterval.size(),	// # of periods in target
			n, mm,
			target_index,
			source_index,
			cur_prd;
		bool
			loop_complete;
		double[]
			array = new double[5];

		this.targetValues = new double[tgt_n];
		for (n = 0; n < tgt_n; n++) {
			this.targetValues[n] = Double.NaN;
		}
		loop_complete = false;
		target_index = 0;
		source_index = 0;
		double val_of_period = 0.0;
		TimeseriesDataVector tdv = new TimeseriesDataVector();
		CalendarDate cd = (CalendarDate)curr_date.copy();
		do {
			cur_prd = cd.month;
			for (n = 0; n < 5; n++) {
				array[n] = Double.NaN;
			}
			mm = 0;
			bool same_period = true;
			do {
				if (source_index >= this.sourceValues.Length) {
					array[mm] = Double.NaN;
				} else if (Double.IsNaN(this.sourceValues[source_index])) {
					array[mm] = Double.NaN;
				} else {
					array[mm] = this.sourceValues[source_index];
				}
				source_index++;
				mm++;
				// A week is assigned to the month of its own date, not split across months, so
				// each month holds 4 or 5 values.
				cd.advance(7);
				if (cur_prd != cd.month) {
					same_period = false;
				}
			} while (same_period);
			tdv.values = array;
			val_of_period = Double.NaN;
			switch (this.method) {
				case FrequencyConversion.ConversionMethod.Unspecified:
					break;
				case FrequencyConversion.ConversionMethod.Average:
					val_of_period = tdv.average();
					break;
				case FrequencyConversion.ConversionMethod.Maximum:
					val_of_period = tdv.maximum();
					break;
				case FrequencyConversion.ConversionMethod.Minimum:
					val_of_period = tdv.minimum();
					break;
				case FrequencyConversion.ConversionMethod.Last:
					val_of_period = tdv.last();
					break;
				case FrequencyConversion.ConversionMethod.First:
					val_of_period = tdv.first();
					break;
				case FrequencyConversion.ConversionMethod.Total:
					val_of_period = tdv.total();
					break;
				case FrequencyConversion.ConversionMethod.Range:
					val_of_period = tdv.range();
					break;
				case FrequencyConversion.ConversionMethod.Spread:
					val_of_period = tdv.spread();
					break;
			}
			if (!Double.IsNaN(val_of_period))
				this.targetValues[target_index] = val_of_period;
			target_index++;
			if (target_index>=tgt_n)
				loop_complete = true;
		} while (!loop_complete);
	}

	/// <summary>
	/// Quarterly version of weeklyToMonthly: each weekly date is mapped to a quarter through a
	/// PeriodicDate, and the group closes when the next date's quarter differs. A quarter's 13 or
	/// 14 weekly dates fit the 15-slot array.
	/// </summary>
	private void weeklyToQuarterly () {
		CalendarDate
			curr_date = this.sourceInterval.start.toCalendarDate(),
			end_date = this.sourceInterval.end.toCalendarDate();

		int
			n_valid = this.sourceInterval.size(),	// # of periods in source
			tgt_n = this.targetInterval.size(),	// # of periods in target
			n, mm,
			target_index,
			source_index,
			cur_prd;
		double[]
			array = new double[15];
		PeriodicDate td = new PeriodicDate();
		td.frequency = new Frequency("Q");

		this.targetValues = new double[tgt_n];
		for (n = 0; n < tgt_n; n++) {
			this.targetValues[n] = Double.NaN;
		}
		bool loop_complete = false;
		target_index = 0;
		source_index = 0;
		double val_of_period = 0.0;
		TimeseriesDataVector tdv = new TimeseriesDataVector();
		CalendarDate cd = (CalendarDate)curr_date.copy();
		do {
			td.fromCalendarDate(cd);
			cur_prd = td.period;
			for (n = 0; n < 15; n++) {
				array[n] = Double.NaN;
			}
			mm = 0;
			bool same_period = true;
			do {
				if (source_index >= this.sourceValues.Length) {
					array[mm] = Double.NaN;
				} else if (Double.IsNaN(this.sourceValues[source_index])) {
					array[mm] = Double.NaN;
				} else {
					array[mm] = this.sourceValues[source_index];
				}
				source_index++;
				mm++;
				cd.advance(7);
				td.fromCalendarDate(cd);
				if (cur_prd != td.period) {
					same_period = false;
				}
			} while (same_period);
			tdv.values = array;
			val_of_period = Double.NaN;
			switch (this.method) {
				case FrequencyConversion.ConversionMethod.Unspecified:
					break;
				case FrequencyConversion.ConversionMethod.Average:
					val_of_period = tdv.average();
					break;
				case FrequencyConversion.ConversionMethod.Maximum:
					val_of_period = tdv.maximum();
					break;
				case FrequencyConversion.ConversionMethod.Minimum:
					val_of_period = tdv.minimum();
					break;
				case FrequencyConversion.ConversionMethod.Last:
					val_of_period = tdv.last();
					break;
				case FrequencyConversion.ConversionMethod.First:
					val_of_period = tdv.first();
					break;
				case FrequencyConversion.ConversionMethod.Total:
					val_of_period = tdv.total();
					break;
				case FrequencyConversion.ConversionMethod.Range:
					val_of_period = tdv.range();
					break;
				case FrequencyConversion.ConversionMethod.Spread:
					val_of_period = tdv.spread();
					break;
			}
			if (!Double.IsNaN(val_of_period))
				this.targetValues[target_index] = val_of_period;
			target_index++;
			if (target_index>=tgt_n)
				loop_complete = true;
		} while (!loop_complete);
	}

	/// <summary>
	/// Annual version of weeklyToMonthly: a group collects every weekly date in one calendar year
	/// (52 or 53) into a 53-slot array and closes when the date 7 days later falls in a new year.
	/// </summary>
	private void weeklyToAnnual () {
		CalendarDate
			curr_date = this.sourceInterval.start.toCalendarDate(),
			end_date = this.sourceInterval.end.toCalendarDate();

		int
			n_valid = this.sourceInterval.size(),	// # of periods in source
			tgt_n = this.targetInterval.size(),	// # of periods in target
			n, mm,
			target_index,
			source_index,
			cur_prd;
		double[]
			array = new double[53];
		PeriodicDate td = new PeriodicDate();
		td.frequency = new Frequency("A");

		this.targetValues = new double[tgt_n];
		for (n = 0; n < tgt_n; n++) {
			this.targetValues[n] = Double.NaN;
		}
		bool loop_complete = false;
		target_index = 0;
		source_index = 0;
		double val_of_period = 0.0;
		TimeseriesDataVector tdv = new TimeseriesDataVector();
		CalendarDate cd = (CalendarDate)curr_date.copy();
		do {
			td.fromCalendarDate(cd);
			cur_prd = td.year;
			for (n = 0; n < 53; n++) {
				array[n] = Double.NaN;
			}
			mm = 0;
			bool same_period = true;
			do {
				if (source_index >= this.sourceValues.Length) {
					array[mm] = Double.NaN;
				} else if (Double.IsNaN(this.sourceValues[source_index])) {
					array[mm] = Double.NaN;
				} else {
					array[mm] = this.sourceValues[source_index];
				}
				source_index++;
				mm++;
				cd.advance(7);
				td.fromCalendarDate(cd);
				if (cur_prd != td.year) {
					same_period = false;
				}
			} while (same_period);
			tdv.values = array;
			val_of_period = Double.NaN;
			switch (this.method) {
				case FrequencyConversion.ConversionMethod.Unspecified:
					break;
				case FrequencyConversion.ConversionMethod.Average:
					val_of_period = tdv.average();
					break;
				case FrequencyConversion.ConversionMethod.Maximum:
					val_of_period = tdv.maximum();
					break;
				case FrequencyConversion.ConversionMethod.Minimum:
					val_of_period = tdv.minimum();
					break;
				case FrequencyConversion.ConversionMethod.Last:
					val_of_period = tdv.last();
					break;
				case FrequencyConversion.ConversionMethod.First:
					val_of_period = tdv.first();
					break;
				case FrequencyConversion.ConversionMethod.Total:
					val_of_period = tdv.total();
					break;
				case FrequencyConversion.ConversionMethod.Range:
					val_of_period = tdv.range();
					break;
				case FrequencyConversion.ConversionMethod.Spread:
					val_of_period = tdv.spread();
					break;
			}
			if (!Double.IsNaN(val_of_period))
				this.targetValues[target_index] = val_of_period;
			target_index++;
			if (target_index>=tgt_n)
				loop_complete = true;
		} while (!loop_complete);
	}

}

}
