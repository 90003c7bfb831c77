/*
 * Maps integer distribution codes to EViews low-to-high method names, with several codes sharing a
 * name: 1 and 3 give "quad_a", and 2, 6 and 8 give "cubic".
 */
using GARRALIN.DataInsight.Database.Allatia.Magellan;

namespace GARRALIN.DataInsight.Database.Allatia.Translators
{
    public class DistributionTranslator
    {
        public static string ToEViewsLoHi(int distribution)
        {
            // Codes 0 and 9 return the same "default" as unknown codes. No input throws or yields
            // null.
            switch (distribution)
            {
                case 5:
                    return "const_a";
                case 4:
                    return "const_s";
                case 7:
                    return "linear";
                case 1:
                case 3:
                    return "quad_a";
                case 2:
                case 6:
                case 8:
                    return "cubic";
                case 0:
                case 9:
                    return "default";
                case 10:
                case 11:
                    return "none";
                default:
                    return "default";
            }
        }
    }
}
