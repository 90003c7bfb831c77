/*
 * Translates frequency codes into EViews frequency strings using a fixed table that the static
 * constructor builds once. ToEViews upper-cases its input before looking it up, so matching
 * ignores case. A blank or unknown code yields null. Both LoadSeries in the service and
 * AttributeTranslator call it.
 */
using System.Collections.Generic;
using GARRALIN.DataInsight.Database.Allatia.Contracts;

namespace GARRALIN.DataInsight.Database.Allatia.Translators
{
    public class FrequencyTranslator
    {
        /// <summary>
        /// Keys are stored upper-case, which ToEViews relies on. Add throws on a duplicate key, so
        /// each code can appear only once, or type initialization fails.
        /// </summary>
        private static readonly IDictionary<string, string> SytanixFreqTable;

        static FrequencyTranslator()
        {
            SytanixFreqTable = new Dictionary<string, string>();
            SytanixFreqTable.Add("ANNL", "A(JAN)");
            SytanixFreqTable.Add("SANN", "S(JAN)");
            SytanixFreqTable.Add("QUAR", "Q(JAN)");
            SytanixFreqTable.Add("MONT", "M");
            SytanixFreqTable.Add("SMON", "BM");
            SytanixFreqTable.Add("TEND", "T");
            SytanixFreqTable.Add("WMO", "W(TUE)");
            SytanixFreqTable.Add("WTU", "W(WED)");
            SytanixFreqTable.Add("WWE", "W(THU)");
            SytanixFreqTable.Add("WTH", "W(FRI)");
            SytanixFreqTable.Add("WFR", "W(SAT)");
            SytanixFreqTable.Add("WSA", "W(SUN)");
            SytanixFreqTable.Add("WSU", "W(MON)");
            SytanixFreqTable.Add("DWY", "D5");
            SytanixFreqTable.Add("DAY", "D7");
            SytanixFreqTable.Add("B1MO", "F(TUE1)");
            SytanixFreqTable.Add("B1TU", "F(WED1)");
            SytanixFreqTable.Add("B1WE", "F(THU1)");
            SytanixFreqTable.Add("B1TH", "F(FRI1)");
            SytanixFreqTable.Add("B1FR", "F(SAT1)");
            SytanixFreqTable.Add("B1SA", "F(SUN1)");
            SytanixFreqTable.Add("B1SU", "F(MON2)");
            SytanixFreqTable.Add("B2MO", "F(TUE2)");
            SytanixFreqTable.Add("B2TU", "F(WED2)");
            SytanixFreqTable.Add("B2WE", "F(THU2)");
            SytanixFreqTable.Add("B2TH", "F(FRI2)");
            SytanixFreqTable.Add("B2FR", "F(SAT2)");
            SytanixFreqTable.Add("B2SA", "F(SUN2)");
            SytanixFreqTable.Add("B2SU", "F(MON1)");
        }

        /// <summary>
        /// Example: "mont" becomes "MONT" and returns "M". "xyz", the empty string and null all
        /// return null.
        /// </summary>
        public static string ToEViews(string frequency)
        {
            if (frequency.IsNotBlank())
            {
                string freqName = frequency.ToUpper();

                if (SytanixFreqTable.ContainsKey(freqName))
                {
                    return SytanixFreqTable[freqName];
                }
            }

            // Callers get null rather than a fallback, and both callers store that null as the
            // Freq value.
            return null;
        }
    }
}
