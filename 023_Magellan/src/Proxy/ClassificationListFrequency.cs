/*
 * Converts the server's frequency classification into the list shown to users, where groups of
 * server frequency codes are merged into one virtual code, and converts selections back. Codes
 * 16–17 become 17, 9–15 become 9, 18–31 become 18 and 4–5 become 4. Each virtual code is itself a
 * member of its group, so it still indexes a valid name. The constructor copies and merges the
 * list and its selection, and PrepareVisibleFrequencyListArray and the string array overload map
 * plain code lists. TranslateVirtualFreqsToServerFreqs expands a selection back into every member
 * code.
 */
using System;
using System.Collections.Generic;
using System.Collections;
using System.Linq;

namespace Magellan.Proxy
{
    class ClassificationListFrequency: LANBEFEN.Persistence.Navigation.ClassificationList
    {
        /// <summary>
        /// Indexed by frequency code minus one, so codes 1 to 31 are valid and any other code
        /// throws IndexOutOfRangeException in FrequencyName. For example, code 12 reads index 11
        /// and gives "Weekly".
        /// </summary>
        private static readonly string[] LongNames =
            {
                "ANNUAL", //0
                "SEMIANNUAL", //1
                "QUARTERLY", //2
                "BIMONTHLY", //3
                "BIMONTHLY", //4
                "MONTHLY", //5
                "SEMIMONTHLY", //6
                "TENDAY", //7
                "WEEKLY", //8
                "WEEKLY", //9
                "WEEKLY", //10
                "WEEKLY", //11
                "WEEKLY", //12
                "WEEKLY", //13
                "WEEKLY", //14
                "DAILY", //15
                "DAILY", //16
                "BIWEEKLY", //17
                "BIWEEKLY", //18
                "BIWEEKLY", //19
                "BIWEEKLY", //20
                "BIWEEKLY", //21
                "BIWEEKLY", //22
                "BIWEEKLY", //23
                "BIWEEKLY", //24
                "BIWEEKLY",//25
                "BIWEEKLY",//26
                "BIWEEKLY",//27
                "BIWEEKLY",//28
                "BIWEEKLY",//29
                "BIWEEKLY" //30
            };

        public static bool IsFrequencyClassification(LANBEFEN.Persistence.Navigation.Navigation.ClassificationName classid)
        {
            return (classid == LANBEFEN.Persistence.Navigation.Navigation.ClassificationName.CLASSIFICATIONS_FREQUENCY);
        }

        private static string ToTitleCase(string inputString)
        {
            // Lower-casing first is needed because TextInfo.ToTitleCase leaves all-uppercase words
            // unchanged; the current thread culture decides the casing rules.
            return System.Threading.Thread.CurrentThread.CurrentCulture.TextInfo.ToTitleCase(inputString.ToLower());
        }

        public ClassificationListFrequency(LANBEFEN.Persistence.Navigation.ClassificationList list)
        {
            name = list.name;
            description = list.description;
            ID = list.ID;
            id_dict = list.id_dict;
            timestamp = list.timestamp;

            // A null item list or a null selection is skipped, and selection values are merged
            // only when there are any.
            if (list.list != null)
            {
                foreach (LANBEFEN.Persistence.Navigation.ClassificationListItem li in list.list)
                    addItem((LANBEFEN.Persistence.Navigation.ClassificationListItem)li.Clone());
            }
            HideServerFrequencies();

            if (list.selection != null)
            {
                selection.values.Capacity = list.selection.values.Count;
                
                foreach (object s in list.selection.values)
                    selection.values.Add(s);
                
                selection.classification = this;
                if (selection.values.Count > 0)
                    HideServerFrequencies(selection);
            }
        }

        /// <summary>
        /// Each value is the member of its group that stands for the whole group.
        /// </summary>
        private enum VirtualFrequencyCode
        {
            DAILY = 17,
            WEEKLY = 9,
            BIWEEKLY = 18,
            BIMONTHLY = 4
        }

        private void HideServerFrequencies()
        {
            Hashtable virtualFrequencies = new Hashtable();
            // Walks backwards so that RemoveAt never shifts an item not yet visited. Invisible
            // items are dropped and visible ones are renamed from their code. For grouped codes,
            // only the first item met for each virtual code survives, with its ID set to that
            // code; survivors are appended at the end in Hashtable order, which is unspecified.
            // int.Parse throws on a non-numeric ID.
            for (int i = list.Count - 1; i >= 0; i--)
            {
                LANBEFEN.Persistence.Navigation.ClassificationListItem li = (LANBEFEN.Persistence.Navigation.ClassificationListItem)list[i];
                if (!li.visible)
                {
                    list.RemoveAt(i);
                    continue;
                }

                int freqCode = int.Parse(li.ID);
                
                li.Name = FrequencyName(freqCode);

                if (FrequencyToChange(freqCode))
                {
                    list.RemoveAt(i);

                    int vid = FreqCodeToVirtualCode(freqCode);
                    if (!virtualFrequencies.ContainsKey(vid))
                    {
                        li.ID = vid.ToString(System.Globalization.CultureInfo.InvariantCulture);
                        if (!virtualFrequencies.ContainsKey(li.ID))
                            virtualFrequencies.Add(li.ID, li);
                    }

                }
            }

            foreach (var s in virtualFrequencies.Keys)
            {
                list.Add(virtualFrequencies[s]);
            }

        }

        private static void HideServerFrequencies(LANBEFEN.Persistence.Navigation.ClassificationSelection classificationSelection)
        {
            ArrayList virtualFrequencies = new ArrayList();
                // Removes grouped codes and appends their distinct virtual codes at the end, in
                // the order met. For example, ["6","10","12"] becomes ["6","9"].
                for (int i = classificationSelection.values.Count - 1; i >= 0; i--)
                {
                    int freqCode = int.Parse((string)classificationSelection.values[i]);
                    if (FrequencyToChange(freqCode))
                    {
                        classificationSelection.values.RemoveAt(i);
                        int vid = FreqCodeToVirtualCode(freqCode);
                        if (!virtualFrequencies.Contains(vid.ToString(System.Globalization.CultureInfo.InvariantCulture)))
                            virtualFrequencies.Add(vid.ToString(System.Globalization.CultureInfo.InvariantCulture));
                    }
                }
                
                classificationSelection.values.AddRange(virtualFrequencies);
        }

        private static bool FrequencyToChange(int code)
        {
            // Matches exactly the codes that FreqCodeToVirtualCode maps to a virtual code; the two
            // must stay in step.
            return   code == 16
                    || code == 17 //day
                    || ( code >= 9 && code <= 15 ) //weeks 
                    || ( code >= 18 && code <= 31) // biweeks
                    || code == 4 || code == 5; //bimenstrial x2
        }

        public static int FreqCodeToVirtualCode(int code)
        {
            if (code == 16 || code == 17)
                return (int)VirtualFrequencyCode.DAILY;
            else if (code >= 9 && code <= 15)
                return (int)VirtualFrequencyCode.WEEKLY;
            else if ( ( code >= 18 && code <= 31))
                return (int)VirtualFrequencyCode.BIWEEKLY;
            else if (code == 4 || code == 5)
                return (int)VirtualFrequencyCode.BIMONTHLY;
            // Codes outside every group pass through unchanged: for example, 6 stays 6 while 12
            // becomes 9.
            return code;
        }

        private static string FrequencyName(int code)
        {
            return ToTitleCase(LongNames[ code - 1 ]);
        }

        public static string[] PrepareVisibleFrequencyListArray(IEnumerable<string> freqs)
        {
            // Keeps first-met order and removes repeats of virtual codes only; a plain code
            // repeated in the input stays repeated. For example, ["1","10","11","6"] gives
            // ["1","9","6"].
            var virtualFreqsList = new ArrayList();
            foreach (var freq in freqs)
            {
                var freqCode = int.Parse(freq);
                if (FrequencyToChange(freqCode))
                {
                    var vid = FreqCodeToVirtualCode(freqCode);
                    var svid = vid.ToString(System.Globalization.CultureInfo.InvariantCulture);
                    if (!virtualFreqsList.Contains(svid))
                        virtualFreqsList.Add(svid);
                }
                else
                {
                    virtualFreqsList.Add(freq);
                }

            }
            return (string[])virtualFreqsList.ToArray(typeof(string));
        }

        public static void TranslateVirtualFreqsToServerFreqs(LANBEFEN.Persistence.Navigation.ClassificationSelection sel)
        {
            // Iterating backwards matters here. Expanded codes are appended past the current index
            // and never revisited, so "4", which expands to "4" and "5", is not expanded again.
            // For example, ["9"] becomes ["9","10",…,"15"]. Any value equal to a virtual code is
            // expanded, so a stored 17 becomes 16 and 17.
            for (var i = sel.values.Count - 1; i >= 0; --i)
            {
                var value = (string)sel.values[i];
                if (IsVirtualfrequency(int.Parse(value)))
                {
                    sel.values.RemoveAt(i);
                    sel.values.AddRange(VirtualCodeToFreqCodeString(value));
                }
            }
        }

        private static bool IsVirtualfrequency(int vcode)
        {
            return vcode == (int)VirtualFrequencyCode.BIMONTHLY ||
                vcode == (int)VirtualFrequencyCode.BIWEEKLY ||
                vcode == (int)VirtualFrequencyCode.DAILY ||
                vcode == (int)VirtualFrequencyCode.WEEKLY;
        }

        /// <summary>
        /// Returns the member codes of a virtual group as invariant strings; any other code comes
        /// back alone.
        /// </summary>
        private static ArrayList VirtualCodeToFreqCodeString(string code)
        {            
            var cl = new ArrayList();
            var iCode = int.Parse(code);

            switch (iCode)
            {
                case (int)VirtualFrequencyCode.BIMONTHLY:
                    cl.Add(((int)4).ToString(System.Globalization.CultureInfo.InvariantCulture));
                    cl.Add(((int)5).ToString(System.Globalization.CultureInfo.InvariantCulture));
                    break;
                case (int)VirtualFrequencyCode.BIWEEKLY:
                    for (var i = 18; i <= 31; ++i)
                        cl.Add(i.ToString(System.Globalization.CultureInfo.InvariantCulture));
                    break;
                case (int)VirtualFrequencyCode.DAILY:
                    cl.Add(((int)16).ToString(System.Globalization.CultureInfo.InvariantCulture));
                    cl.Add(((int) 17).ToString(System.Globalization.CultureInfo.InvariantCulture));
                    break;
                case (int)VirtualFrequencyCode.WEEKLY:
                    for (var i = 9; i <= 15; ++i)
                        cl.Add(i.ToString(System.Globalization.CultureInfo.InvariantCulture));
                    break;
                default:
                    cl.Add(iCode.ToString(System.Globalization.CultureInfo.InvariantCulture));
                    break;
            }
            return cl;
        }

        internal static string[] FreqCodeToVirtualCode(string[] visibleNodeIds)
        {
            // Maps each id one to one without removing repeats, so several members of one group
            // yield the same virtual id several times.
            return visibleNodeIds.Select(id => S(id)).ToArray();
        }

        private static string S(string id)
        {
            return FreqCodeToVirtualCode(int.Parse(id)).ToString();
        }
    }
}
