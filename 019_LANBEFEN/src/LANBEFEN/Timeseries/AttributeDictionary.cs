using System;

namespace LANBEFEN.Timeseries
{
    /// <summary>
    /// The reply to GetAttributeDictionary and its entries; the contract and the XML type lists
    /// name them.
    /// </summary>
    [Serializable]
    public class AttributeDictionary { }

    [Serializable]
    public class AttributeDictionaryItem { }
}
