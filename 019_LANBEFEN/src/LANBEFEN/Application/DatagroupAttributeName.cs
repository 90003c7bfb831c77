using System;

namespace LANBEFEN.Application
{
    /// <summary>
    /// A data group attribute name; the XML type list of the wire message names it.
    /// </summary>
    [Serializable]
    public class DatagroupAttributeName { }
}
