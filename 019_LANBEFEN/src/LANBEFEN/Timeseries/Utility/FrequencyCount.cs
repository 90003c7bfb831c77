/*
 * Serializable pair of a frequency code and a count, starting as UNSPECIFIED with zero unless both
 * are passed to the constructor.
 */
using System;

namespace LANBEFEN.Timeseries.Utility
{
    [Serializable]
    public class FrequencyCount
    {
        public Frequency.FrequencyCode code;
        public UInt64 count;

        public FrequencyCount()
        {
            code = Frequency.FrequencyCode.UNSPECIFIED;
            count = 0;
        }
        public FrequencyCount(Frequency.FrequencyCode code, UInt64 count)
        {
            this.code = code;
            this.count = count;
        }
    }
}
