/*
 * Wraps a DateTime that ToString shows as its short date in the current culture, dropping the
 * time.
 */
using System;

namespace Models.Timeseries.Attributes
{
    public class DateTimeAttribute
    {
        public DateTime Value { get; set; }

        public DateTimeAttribute(DateTime value)
        {
            Value = value;
        }

        public override string ToString()
        {
            return Value.ToShortDateString();
        }
    }
}
