/*
 * Timeseries-specific exception with no state of its own; every constructor forwards its arguments
 * unchanged to MagellanException.
 */
using System;
using LANBEFEN.Application;

namespace LANBEFEN.Timeseries
{
	public class TimeseriesException : MagellanException
	{
		public TimeseriesException() : base()
		{ }

		public TimeseriesException(String message) : base(message)
		{ }

		public TimeseriesException(String message, Exception innerEx) : base(message, innerEx)
		{ }

		/// <summary>
		/// isCritical is passed through untouched; its handling belongs to the base class.
		/// </summary>
		public TimeseriesException(String message, Boolean isCritical) : base(message, isCritical)
		{ }

		public TimeseriesException(String message, Exception innerEx, Boolean isCritical) : base(message, innerEx, isCritical)
		{ }

	}
}
