using System;
using System.Collections.Generic;

namespace LANBEFEN.Timeseries.Utility
{
    /// <summary>
    /// How many series of a collection have each frequency, one entry per frequency seen.
    /// </summary>
    [Serializable]
    public class FrequencyCounts : List<FrequencyCount>
    {
        public void addCount(Frequency.FrequencyCode code, UInt64 count)
        {
            foreach (FrequencyCount fc in this)
            {
                if (fc.code == code)
                {
                    fc.count += count;
                    return;
                }
            }
            Add(new FrequencyCount(code, count));
        }
    }
}
