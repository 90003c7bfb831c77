using System;
using System.Collections.Generic;

namespace LANBEFEN.Timeseries.Utility
{
    /// <summary>
    /// A list of frequencies; Frequency.frequencies() gives every known one.
    /// </summary>
    [Serializable]
    public class Frequencies : List<Frequency>
    {
    }
}
