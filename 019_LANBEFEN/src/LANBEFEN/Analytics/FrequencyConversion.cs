/*
 * Converts a timeseries from one interval to another. Callers fill in source (interval and values)
 * and target (interval), and may pick the conversion and interpolation methods, then call convert.
 * convert checks these inputs, passes them to a new FrequencyConverter and stores that converter's
 * result in target.values. The static helpers map both enums to and from lowercase names so that a
 * method can be kept as text.
 */
using System;
using LANBEFEN.Timeseries;

namespace LANBEFEN.Analytics
{
	/// <summary>
	/// Performs frequency conversion for a timeseries wrapper.
	/// </summary>
	public class FrequencyConversion
	{
		/// <summary>
		/// The chosen ConversionMethod is passed straight to FrequencyConverter; convert turns
		/// Unspecified into Average before passing it on.
		/// </summary>
		public enum ConversionMethod { Unspecified, Average, First, Last, Maximum, Minimum, Range, Spread, Total };
		/// <summary>
		/// The chosen InterpolationMethod is passed through the same way; convert turns Unspecified
		/// into Repeat.
		/// </summary>
		public enum InterpolationMethod { Unspecified, Spline, Prorate, Linear, Geometric, Repeat };

		private ConversionMethod m_Method;
		/// <summary>
		/// Get/set the conversion method to use.  Default: Unspecified.
		/// </summary>
		public ConversionMethod method
		{
			get { return m_Method; }
			set { m_Method = value; }
		}

		private InterpolationMethod m_Interpolation;
		/// <summary>
		/// Get/set the interpolation method for interval offset conversion (eg. Tuesday to Monday).
		/// </summary>
		public InterpolationMethod interpolation
		{
			get { return m_Interpolation; }
			set { m_Interpolation = value; }
		}

		private TimeseriesDataVector m_SourceDataVector;
		/// <summary>
		/// Get/set the source wrapper for the frequency conversion.
		/// </summary>
		public TimeseriesDataVector source
		{
			get { return m_SourceDataVector; }
			set { m_SourceDataVector = value; }
		}

		private TimeseriesDataVector m_TargetDataVector;
		/// <summary>
		/// Get/set the target wrapper for the frequency conversion.
		/// </summary>
		public TimeseriesDataVector target
		{
			get { return m_TargetDataVector; }
			set { m_TargetDataVector = value; }
		}

		/// <summary>
		/// Both wrappers start as new TimeseriesDataVector objects, so source and target are not
		/// null unless a caller assigns null. Their intervals and values come from the
		/// TimeseriesDataVector constructor until the caller sets them, and convert checks them as
		/// found.
		/// </summary>
		private void default_initialization()
		{
			m_Method = ConversionMethod.Unspecified;
			m_Interpolation = InterpolationMethod.Unspecified;
			m_SourceDataVector = new TimeseriesDataVector();
			m_TargetDataVector = new TimeseriesDataVector();
		}

		public FrequencyConversion()
		{
			default_initialization();
		}

		/// <summary>
		/// Performs the conversion - source and target data vectors, methods, and intervals must be set first.
		/// </summary>
		public void convert()
		{
			// The checks run in order and the first one that fails throws a TimeseriesException.
			// target.values is not checked because convert overwrites it.
			if(source == null)
				throw new TimeseriesException("Frequency Conversion: source is null.");
			if(source.interval == null)
				throw new TimeseriesException("Frequency Conversion: source interval is null.");
			if(source.values == null)
				throw new TimeseriesException("Frequency Conversion: source vector is null.");
			if(!source.interval.isValid())
				throw new TimeseriesException("Frequency Conversion: source interval is not valid.");

			if(target == null)
				throw new TimeseriesException("Frequency Conversion: target is null.");
			if(target.interval == null)
				throw new TimeseriesException("Frequency Conversion: target interval is null.");
			if(!target.interval.isValid())
				throw new TimeseriesException("Frequency Conversion: target interval is not valid.");

			// The defaults are written back through the properties, so after a call made with
			// Unspecified, method reads Average and interpolation reads Repeat from then on,
			// including on later calls.
			if(method == ConversionMethod.Unspecified)
				method = ConversionMethod.Average;
			if(interpolation == InterpolationMethod.Unspecified)
				interpolation = InterpolationMethod.Repeat;

			// A new converter is built on each call, so nothing is carried between conversions
			// except the defaults written back above.
			FrequencyConverter fc = new FrequencyConverter();

			fc.method = method;
			fc.interpolation = interpolation;

			fc.sourceInterval = source.interval;
			fc.sourceValues = source.values;
			fc.targetInterval = target.interval;

			fc.go();

			// The converter's result replaces target.values; target.interval stays as the caller
			// set it.
			target.values = fc.targetValues;
		}

		/// <summary>
		/// Returns the lowercase name that StringToConversionMethod accepts. Unspecified, or any
		/// value outside the enum, gives an empty string, and that string maps back to Unspecified.
		/// </summary>
		public static string ConversionMethodToString(ConversionMethod method)
		{
			string s;

			switch(method)
			{
				case ConversionMethod.Average:
					s = "average";
					break;
				case ConversionMethod.First:
					s = "first";
					break;
				case ConversionMethod.Last:
					s = "last";
					break;
				case ConversionMethod.Maximum:
					s = "maximum";
					break;
				case ConversionMethod.Minimum:
					s = "minimum";
					break;
				case ConversionMethod.Range:
					s = "range";
					break;
				case ConversionMethod.Spread:
					s = "spread";
					break;
				case ConversionMethod.Total:
					s = "total";
					break;
				default:
					s = "";
					break;
			}
			return s;
		}

		public static ConversionMethod StringToConversionMethod(string method)
		{
			ConversionMethod cs = ConversionMethod.Unspecified;

			// Lowering the text first makes the match ignore case, so "Average" and "AVERAGE" both
			// give Average. Any text not listed gives Unspecified.
			switch(method.ToLower())
			{
				case "average":
					cs = ConversionMethod.Average;
					break;
				case "first":
					cs = ConversionMethod.First;
					break;
				case "last":
					cs = ConversionMethod.Last;
					break;
				case "maximum":
					cs = ConversionMethod.Maximum;
					break;
				case "minimum":
					cs = ConversionMethod.Minimum;
					break;
				case "range":
					cs = ConversionMethod.Range;
					break;
				case "spread":
					cs = ConversionMethod.Spread;
					break;
				case "total":
					cs = ConversionMethod.Total;
					break;
				default:
					cs = ConversionMethod.Unspecified;
					break;
			}
			return cs;
		}

		/// <summary>
		/// Uses the same scheme as ConversionMethodToString: Unspecified gives an empty string,
		/// which StringToInterpolationMethod maps back to Unspecified.
		/// </summary>
		public static string InterpolationMethodToString(InterpolationMethod method)
		{
			string s = "";
			switch(method)
			{
				case InterpolationMethod.Geometric:
					s = "geometric";
					break;
				case InterpolationMethod.Linear:
					s = "linear";
					break;
				case InterpolationMethod.Prorate:
					s = "prorate";
					break;
				case InterpolationMethod.Repeat:
					s = "repeat";
					break;
				case InterpolationMethod.Spline:
					s = "spline";
					break;
				default:
					s = "";
					break;
			}
			return s;
		}

		public static InterpolationMethod StringToInterpolationMethod(string method)
		{
			InterpolationMethod im = InterpolationMethod.Unspecified;

			// Matching ignores case here too, so "Linear" gives Linear and any text not listed
			// gives Unspecified.
			switch(method.ToLower())
			{
				case "geometric":
					im = InterpolationMethod.Geometric;
					break;
				case "linear":
					im = InterpolationMethod.Linear;
					break;
				case "prorate":
					im = InterpolationMethod.Prorate;
					break;
				case "repeat":
					im = InterpolationMethod.Repeat;
					break;
				case "spline":
					im = InterpolationMethod.Spline;
					break;
				default:
					im = InterpolationMethod.Unspecified;
					break;
			}
			return im;
		}
	}
}
