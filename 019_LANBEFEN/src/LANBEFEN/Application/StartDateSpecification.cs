/*
 * Serializable holder for a start date, a period count, units and an option; Date starts at
 * DateTime.MinValue, so an unset start date is never later than any DateTime.
 */
using System;

namespace LANBEFEN.Application
{
    /// <summary>
    /// Summary description for StartDateSpecification.
    /// </summary>
    [Serializable()] public class StartDateSpecification {
        public DateTime Date;
        public int NumberOfPeriods;
        public DateUnits Units;
        public StartDateOption Option;

        public StartDateSpecification() {
            Date = DateTime.MinValue;
        }
    }
}
