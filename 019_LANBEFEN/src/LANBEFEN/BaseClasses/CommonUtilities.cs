/*
 * Formats a date as year, two-digit month and two-digit day with no separators, so month 3 and day
 * 7 become "03" and "07"; the year is not padded.
 */
namespace LANBEFEN.BaseClasses
{
    using System;

    public class CommonUtilities
    {
        public static string DateToString(DateTime date)
        {
            string s = date.Year.ToString();
            if (date.Month < 10)
            {
                s = s + "0";
            }
            s = s + date.Month;
            if (date.Day < 10)
            {
                s = s + "0";
            }
            return (s + date.Day);
        }
    }
}
