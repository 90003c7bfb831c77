/*
 * Calls three operations of a SOAP web service through SoapHttpClientProtocol.Invoke. Each method
 * passes its in arguments, in declared order, as an object array. Invoke serializes them as a
 * wrapped literal request and returns the reply values, with the return value first and the out
 * values after it. The types below give the XML names and namespace of those requests and replies.
 * The completed-event classes carry only an error, a cancel flag and user state.
 */
using System;
using System.ComponentModel;
using System.Web.Services;
using System.Web.Services.Description;
using System.Web.Services.Protocols;
using System.Xml.Serialization;

namespace GARRALIN.DataInsight.Database.Allatia.Magellan
{
    /// <summary>
    /// Client of the Magellan API web service (SOAP 1.1, document/literal, namespace
    /// http://MagellanAPI/), with the operations and types that this extension calls.
    /// </summary>
    [WebServiceBinding(Name = "ServiceSoap", Namespace = Ns)]
    public class Service : SoapHttpClientProtocol
    {
        /// <summary>
        /// One constant names both the binding and every XmlType namespace, so request elements and
        /// type elements stay in the same namespace.
        /// </summary>
        internal const string Ns = "http://MagellanAPI/";

        /// <summary>
        /// The SOAP action is Ns plus the operation name, and Wrapped puts the parameters inside an
        /// element named after the operation.
        /// </summary>
        [SoapDocumentMethod(Ns + "GetContext", RequestNamespace = Ns, ResponseNamespace = Ns, Use = SoapBindingUse.Literal, ParameterStyle = SoapParameterStyle.Wrapped)]
        public void GetContext(string login, string password, string application,
            [XmlElement(IsNullable = true)] out MnemonicPreference? preference,
            [XmlElement(IsNullable = true)] out ExceptionInformation exceptionInformation)
        {
            // Out parameters are not sent; the array holds only the three inputs.
            var results = Invoke("GetContext", new object[] { login, password, application });
            // The method returns void, so the out values start at index 0 in the order they are
            // declared; a nil element gives null.
            preference = (MnemonicPreference?)results[0];
            exceptionInformation = (ExceptionInformation)results[1];
        }

        [SoapDocumentMethod(Ns + "SetContext", RequestNamespace = Ns, ResponseNamespace = Ns, Use = SoapBindingUse.Literal, ParameterStyle = SoapParameterStyle.Wrapped)]
        [return: XmlElement(IsNullable = true)]
        public ExceptionInformation SetContext(string login, string password, string application, string context,
            [XmlElement(IsNullable = true)] MnemonicPreference? preference)
        {
            // A null preference is written as a nil element, as the attribute on the parameter
            // asks.
            var results = Invoke("SetContext", new object[] { login, password, application, context, preference });
            return (ExceptionInformation)results[0];
        }

        /// <summary>
        /// The start and end dates may be null, and they are then sent as nil elements.
        /// </summary>
        [SoapDocumentMethod(Ns + "Refresh", RequestNamespace = Ns, ResponseNamespace = Ns, Use = SoapBindingUse.Literal, ParameterStyle = SoapParameterStyle.Wrapped)]
        public SytanixRefreshResult[] Refresh(string login, string password, string application, SytanixSeriesIdForRefresh[] seriesIds, bool attributesOnly,
            [XmlElement(IsNullable = true)] DateTime? startDate,
            [XmlElement(IsNullable = true)] DateTime? endDate,
            [XmlElement(IsNullable = true)] out ExceptionInformation information)
        {
            var results = Invoke("Refresh", new object[] { login, password, application, seriesIds, attributesOnly, startDate, endDate });
            // Here the return value takes index 0, so the out value sits at index 1.
            information = (ExceptionInformation)results[1];
            return (SytanixRefreshResult[])results[0];
        }
    }

    /// <summary>An error reported inside a response rather than as a fault.</summary>
    [XmlType(Namespace = Service.Ns)]
    public class ExceptionInformation
    {
        public string Message { get; set; }
    }

    /// <summary>
    /// On the wire this type is SeriesId; XmlInclude lets the serializer write and read the derived
    /// SeriesIdForRefresh wherever this type is declared.
    /// </summary>
    [XmlType("SeriesId", Namespace = Service.Ns)]
    [XmlInclude(typeof(SytanixSeriesIdForRefresh))]
    public class SytanixSeriesId
    {
        public string Bank { get; set; }
        public string Mnemonic { get; set; }
        public string Version { get; set; }
        public string SeriesType { get; set; }
    }

    /// <summary>A series id with the time of the copy the client holds; the server answers UpToDate when nothing is newer.</summary>
    [XmlType("SeriesIdForRefresh", Namespace = Service.Ns)]
    public class SytanixSeriesIdForRefresh : SytanixSeriesId
    {
        /// <summary>
        /// A null value is written as a nil element rather than left out.
        /// </summary>
        [XmlElement(IsNullable = true)]
        public DateTime? SyncTime { get; set; }
    }

    [XmlType("RefreshResult", Namespace = Service.Ns)]
    public class SytanixRefreshResult
    {
        public SeriesStatus Status { get; set; }
        public SytanixSeriesHeader Series { get; set; }
        [XmlElement(IsNullable = true)]
        public DateTime? SyncTime { get; set; }
        public SytanixObservations Observations { get; set; }
    }

    [XmlType("SeriesHeader", Namespace = Service.Ns)]
    public class SytanixSeriesHeader
    {
        /// <summary>
        /// Declared as the base type, so through XmlInclude the element may also hold the derived
        /// refresh id.
        /// </summary>
        public SytanixSeriesId SeriesId { get; set; }
        public SytanixAttributes Attributes { get; set; }
    }

    [XmlType("Attributes", Namespace = Service.Ns)]
    public class SytanixAttributes
    {
        /// <summary>
        /// Not nullable, so a missing element leaves DateTime's default value.
        /// </summary>
        public DateTime LastUpdate { get; set; }
        public string Frequency { get; set; }
        public DateTime StartDate { get; set; }
        public DateTime EndDate { get; set; }
        public int Conversion { get; set; }
        public int Distribution { get; set; }
        public string ShortLabel { get; set; }
        public string LongLabel { get; set; }
        public string ExplorerLabel { get; set; }
        public string Unit { get; set; }
        public string Scale { get; set; }
        /// <summary>
        /// Each entry is a Source element inside SourceList; BankList uses Bank elements the same
        /// way.
        /// </summary>
        [XmlArrayItem("Source")]
        public string[] SourceList { get; set; }
        [XmlArrayItem("Bank")]
        public string[] BankList { get; set; }
    }

    /// <summary>The observations of one series, from its start date on, one a period.</summary>
    [XmlType("Observations", Namespace = Service.Ns)]
    public class SytanixObservations
    {
        public double[] Vector { get; set; }
    }

    /// <summary>
    /// These event argument classes add nothing to AsyncCompletedEventArgs, and their constructors
    /// are internal, so only this assembly creates them.
    /// </summary>
    public class TestCompletedEventArgs : AsyncCompletedEventArgs
    {
        internal TestCompletedEventArgs(Exception exception, bool cancelled, object userState) : base(exception, cancelled, userState) { }
    }

    public class GetBanksCompletedEventArgs : AsyncCompletedEventArgs
    {
        internal GetBanksCompletedEventArgs(Exception exception, bool cancelled, object userState) : base(exception, cancelled, userState) { }
    }

    public class RefreshCompletedEventArgs : AsyncCompletedEventArgs
    {
        internal RefreshCompletedEventArgs(Exception exception, bool cancelled, object userState) : base(exception, cancelled, userState) { }
    }

    public class SetContextCompletedEventArgs : AsyncCompletedEventArgs
    {
        internal SetContextCompletedEventArgs(Exception exception, bool cancelled, object userState) : base(exception, cancelled, userState) { }
    }

    public class GetContextCompletedEventArgs : AsyncCompletedEventArgs
    {
        internal GetContextCompletedEventArgs(Exception exception, bool cancelled, object userState) : base(exception, cancelled, userState) { }
    }

    public class SearchCompletedEventArgs : AsyncCompletedEventArgs
    {
        internal SearchCompletedEventArgs(Exception exception, bool cancelled, object userState) : base(exception, cancelled, userState) { }
    }
}
