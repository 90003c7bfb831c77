using System;
using System.CodeDom.Compiler;
using System.Web.Services;
using System.Xml.Serialization;
using System.Web.Services.Protocols;

namespace GARRALIN.DataInsight.Database.Allatia.Magellan
{
    [Serializable]
    [GeneratedCodeAttribute("System.Xml", "4.0.30319.225")]
    [XmlTypeAttribute(Namespace = "http://MagellanAPI/")]
    public enum SeriesStatus
    {
        Ok,
        Unsubscribed,
        NotExists,
        Ambiguous,
        UpToDate,
        InvalidMnemonic,
        InvalidSeriesType,
        InvalidBank,
    }

    [Serializable]
    [GeneratedCodeAttribute("System.Xml", "4.0.30319.225")]
    [XmlTypeAttribute(Namespace = "http://MagellanAPI/")]
    public enum SearchResultStatus
    {
        Ok,
        EmptyResult,
        ResultExeedsUserLimit,
        ResultExeedsServerLimit,
        ResultExeedsCountLimit,
        ExpressionTooComplex,
        InvalidSearch,
    }

    [GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1")]
    public delegate void TestCompletedEventHandler(object sender, TestCompletedEventArgs e);

    [GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1")]
    public delegate void GetBanksCompletedEventHandler(object sender, GetBanksCompletedEventArgs e);

    [GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1")]
    public delegate void RefreshCompletedEventHandler(object sender, RefreshCompletedEventArgs e);

    [GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1")]
    public delegate void SetContextCompletedEventHandler(object sender, SetContextCompletedEventArgs e);

    [GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1")]
    public delegate void GetContextCompletedEventHandler(object sender, GetContextCompletedEventArgs e);

    [GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1")]
    public delegate void SearchCompletedEventHandler(object sender, SearchCompletedEventArgs e);

    [Serializable]
    [GeneratedCodeAttribute("System.Xml", "4.0.30319.225")]
    [XmlTypeAttribute(Namespace = "http://MagellanAPI/")]
    public enum MnemonicPreference
    {
        BELROBEXMnemonic,
        GALTAVEXMnemonic
    }
}
