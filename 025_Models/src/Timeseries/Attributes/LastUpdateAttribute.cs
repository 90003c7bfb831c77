/*
 * Wraps a DateTime that ToString shows as the short date, a space, then the short time, both in
 * the current culture.
 */
using System;

namespace Models.Timeseries.Attributes
{
    public class LastUpdateAttribute
    {
        public DateTime Value { get; set; }

        public LastUpdateAttribute(DateTime dateTime)
        {
            Value = dateTime;
        }

        public override string ToString()
        {
            return Value.ToShortDateString() + " " + Value.ToShortTimeString();
        }
    }
}
