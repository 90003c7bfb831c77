/*
 * Maps integer conversion codes to EViews high-to-low method names. Codes 1 to 8 and 12 to 15 have
 * their own names.
 */
using GARRALIN.DataInsight.Database.Allatia.Magellan;

namespace GARRALIN.DataInsight.Database.Allatia.Translators
{
    public class ConversionTranslator
    {
        /// <summary>
        /// Every other code, including 0, 9, 10, 11 and negatives, returns "default". The result is
        /// never null.
        /// </summary>
        public static string ToEViewsHiLo(int conversion)
        {
            switch (conversion)
            {
                case 1:
                    return "average";
                case 2:
                    return "sum";
                case 3:
                    return "last";
                case 4:
                    return "first";
                case 5:
                    return "average_na";
                case 6:
                    return "sum_na";
                case 7:
                    return "last_na";
                case 8:
                    return "first_na";
                case 12:
                    return "max";
                case 13:
                    return "min";
                case 14:
                    return "max_na";
                case 15:
                    return "min_na";
                default:
                    return "default";
            }
        }
    }
}
