using System;
using System.Xml.Serialization;

namespace SIAccess.MisaTro.SecuritiesInsight
{
    // The securities-search types that the remote contract names. Their content is the server's;
    // the client only needs them to exist for the contract and the XML type lists.

    // Named apart in XML from LANBEFEN.Application.Dictionaries, which the same type lists hold.
    [Serializable, XmlType("SIDictionaries")]
    public class Dictionaries { }

    [Serializable]
    public class SIFindCompaniesResult { }

    [Serializable]
    public class SISearchResult { }

    [Serializable]
    public class SISearchResult2 { }

    public enum SearchedAttribute { }
}
