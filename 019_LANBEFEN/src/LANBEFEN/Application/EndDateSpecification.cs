/*
 * Serializable holder for an end date, a period count, units and an option; Date starts at
 * DateTime.MaxValue, so an unset end date is never earlier than any DateTime.
 */
using System;

namespace LANBEFEN.Application
{
    /// <summary>
    /// Summary description for EndDateSpecification.
    /// </summary>
    [Serializable()] public class EndDateSpecification {
        public DateTime Date;
        public int NumberOfPeriods;
        public DateUnits Units;
        public EndDateOption Option;

        public EndDateSpecification() {
            Date = DateTime.MaxValue;
        }
    }
}
