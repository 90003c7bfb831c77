// Stand-in for the Magellan API web service (SOAP 1.1, document/literal, namespace
// http://MagellanAPI/) that the C# database extension (021) reads series from. It answers
// GetContext, SetContext and Refresh from data/magellan-api/magellan.json: users with their
// passwords, subscribed banks and mnemonic preference (SetContext keeps a new one for the life of
// the process), and series keyed by bank, mnemonic, version and type with their attributes and
// observations. A bad login is a fault whose text holds <reason>userid not valid</reason> or
// <reason>password not valid</reason>.
using System;
using System.Collections.Concurrent;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using System.Net;
using System.Xml;
using System.Xml.Linq;
using Newtonsoft.Json.Linq;

namespace DataServices
{
    public class MagellanApiHandler : ServiceHandler
    {
        public override string Prefix { get { return "/magellan-api/"; } }

        static readonly XNamespace Soap = "http://schemas.xmlsoap.org/soap/envelope/";
        static readonly XNamespace Xsi = "http://www.w3.org/2001/XMLSchema-instance";
        static readonly XNamespace Ns = "http://MagellanAPI/";

        // Preferences set through SetContext, by login.
        readonly ConcurrentDictionary<string, string> _preferences = new ConcurrentDictionary<string, string>();

        public override void Handle(HttpListenerContext context, string path)
        {
            var call = XDocument.Parse(ReadBody(context)).Root.Element(Soap + "Body").Elements().First();
            var data = JObject.Parse(ReadData("magellan.json"));
            XElement answer;
            try
            {
                var user = Login(data, Text(call, "login"), Text(call, "password"));
                switch (call.Name.LocalName)
                {
                    case "GetContext":
                        string preference;
                        if (!_preferences.TryGetValue((string)user["login"], out preference))
                            preference = (string)user["preference"];
                        answer = new XElement(Ns + "GetContextResponse", preference == null ? null : new XElement(Ns + "preference", preference));
                        break;
                    case "SetContext":
                        var value = call.Element(Ns + "preference");
                        if (value == null || (string)value.Attribute(Xsi + "nil") == "true")
                        {
                            answer = new XElement(Ns + "SetContextResponse",
                                new XElement(Ns + "SetContextResult", new XElement(Ns + "Message", "preference not given")));
                        }
                        else
                        {
                            _preferences[(string)user["login"]] = value.Value;
                            answer = new XElement(Ns + "SetContextResponse");
                        }
                        break;
                    case "Refresh":
                        answer = new XElement(Ns + "RefreshResponse", new XElement(Ns + "RefreshResult", Refresh(data, user, call)));
                        break;
                    default:
                        throw new InvalidOperationException("unknown operation " + call.Name.LocalName);
                }
            }
            catch (InvalidOperationException ex)
            {
                var fault = new XElement(Soap + "Fault", new XElement("faultcode", "soap:Client"), new XElement("faultstring", ex.Message));
                Reply(context, 500, "text/xml; charset=utf-8", Envelope(fault));
                return;
            }
            Reply(context, 200, "text/xml; charset=utf-8", Envelope(answer));
        }

        static string Envelope(XElement body)
        {
            return new XDocument(new XElement(Soap + "Envelope", new XAttribute(XNamespace.Xmlns + "soap", Soap),
                new XAttribute(XNamespace.Xmlns + "xsi", Xsi), new XElement(Soap + "Body", body))).ToString();
        }

        static string Text(XElement parent, string name)
        {
            var element = parent.Element(Ns + name);
            return element == null || (string)element.Attribute(Xsi + "nil") == "true" ? null : element.Value;
        }

        static DateTime? Date(XElement parent, string name)
        {
            var text = Text(parent, name);
            return text == null ? (DateTime?)null : XmlConvert.ToDateTime(text, XmlDateTimeSerializationMode.Unspecified);
        }

        static JObject Login(JObject data, string login, string password)
        {
            var user = data["users"].Cast<JObject>().FirstOrDefault(u => (string)u["login"] == login);
            if (user == null)
                throw new InvalidOperationException("Login refused: <reason>userid not valid</reason>");
            if ((string)user["password"] != password)
                throw new InvalidOperationException("Login refused: <reason>password not valid</reason>");
            return user;
        }

        static IEnumerable<XElement> Refresh(JObject data, JObject user, XElement call)
        {
            var attributesOnly = Text(call, "attributesOnly") == "true";
            var startDate = Date(call, "startDate");
            var endDate = Date(call, "endDate");
            foreach (var id in call.Element(Ns + "seriesIds").Elements())
            {
                string bank = Text(id, "Bank"), mnemonic = Text(id, "Mnemonic"), version = Text(id, "Version"), type = Text(id, "SeriesType");
                var found = data["series"].Cast<JObject>().Where(s =>
                    (string.IsNullOrEmpty(bank) || Same(s["bank"], bank)) && Same(s["mnemonic"], mnemonic)
                    && (string.IsNullOrEmpty(version) || Same(s["version"], version))
                    && (string.IsNullOrEmpty(type) || Same(s["type"], type))).ToList();
                if (found.Count == 0)
                {
                    yield return Status("NotExists");
                    continue;
                }
                if (found.Count > 1)
                {
                    yield return Status("Ambiguous");
                    continue;
                }
                var series = found[0];
                var lastUpdate = (DateTime)series["lastUpdate"];
                var syncTime = Date(id, "SyncTime");
                if (!user["banks"].Values<string>().Contains((string)series["bank"]))
                    yield return Status("Unsubscribed");
                else if (syncTime.HasValue && syncTime.Value >= lastUpdate)
                    yield return Status("UpToDate");
                else
                    yield return Found(series, attributesOnly, startDate, endDate);
            }
        }

        static bool Same(JToken value, string text)
        {
            return string.Equals((string)value, text, StringComparison.OrdinalIgnoreCase);
        }

        static XElement Status(string status)
        {
            return new XElement(Ns + "RefreshResult", new XElement(Ns + "Status", status));
        }

        static XElement Found(JObject series, bool attributesOnly, DateTime? startDate, DateTime? endDate)
        {
            var frequency = (string)series["frequency"];
            var start = (DateTime)series["start"];
            var values = series["values"].Select(v => v.Type == JTokenType.Null ? double.NaN : (double)v).ToList();
            var end = Step(frequency, start, values.Count - 1);
            var lastUpdate = (DateTime)series["lastUpdate"];

            var result = new XElement(Ns + "RefreshResult",
                new XElement(Ns + "Status", "Ok"),
                new XElement(Ns + "Series",
                    new XElement(Ns + "SeriesId",
                        new XElement(Ns + "Bank", (string)series["bank"]), new XElement(Ns + "Mnemonic", (string)series["mnemonic"]),
                        new XElement(Ns + "Version", (string)series["version"]), new XElement(Ns + "SeriesType", (string)series["type"])),
                    new XElement(Ns + "Attributes",
                        new XElement(Ns + "LastUpdate", Xml(lastUpdate)),
                        new XElement(Ns + "Frequency", frequency),
                        new XElement(Ns + "StartDate", Xml(start)),
                        new XElement(Ns + "EndDate", Xml(end)),
                        new XElement(Ns + "Conversion", (int)series["conversion"]),
                        new XElement(Ns + "Distribution", (int)series["distribution"]),
                        Optional(series, "shortLabel", "ShortLabel"), Optional(series, "longLabel", "LongLabel"),
                        Optional(series, "explorerLabel", "ExplorerLabel"), Optional(series, "unit", "Unit"), Optional(series, "scale", "Scale"),
                        new XElement(Ns + "SourceList", series["sources"].Select(s => new XElement(Ns + "Source", (string)s))),
                        new XElement(Ns + "BankList", new XElement(Ns + "Bank", (string)series["bank"])))),
                new XElement(Ns + "SyncTime", Xml(lastUpdate)));
            if (!attributesOnly)
            {
                // The vector runs from the period holding startDate to the one holding endDate (the
                // series' own range where a date is not given), NaN where the series has no value.
                var first = startDate.HasValue ? Index(frequency, start, startDate.Value) : 0;
                var last = endDate.HasValue ? Index(frequency, start, endDate.Value) : values.Count - 1;
                var vector = new XElement(Ns + "Vector");
                for (var i = first; i <= last; i++)
                    vector.Add(new XElement(Ns + "double", XmlConvert.ToString(i >= 0 && i < values.Count ? values[i] : double.NaN)));
                result.Add(new XElement(Ns + "Observations", vector));
            }
            return result;
        }

        static XElement Optional(JObject series, string field, string name)
        {
            return series[field] == null ? null : new XElement(Ns + name, (string)series[field]);
        }

        static string Xml(DateTime date)
        {
            return date.ToString("yyyy-MM-ddTHH:mm:ss", CultureInfo.InvariantCulture);
        }

        static int MonthsPerPeriod(string frequency)
        {
            switch (frequency)
            {
                case "ANNL": return 12;
                case "QUAR": return 3;
                case "MONT": return 1;
                default: throw new InvalidOperationException("frequency not served: " + frequency);
            }
        }

        static DateTime Step(string frequency, DateTime start, int periods)
        {
            return start.AddMonths(periods * MonthsPerPeriod(frequency));
        }

        /// <summary>The index of the period that holds the date, counted from the series start.</summary>
        static int Index(string frequency, DateTime start, DateTime date)
        {
            var months = (date.Year - start.Year) * 12 + date.Month - start.Month;
            return (int)Math.Floor(months / (double)MonthsPerPeriod(frequency));
        }
    }
}
