// Stand-in for the Magellan proxy service that the browser's services (023, through the 024
// client) call: every call is EntryPoint31(methodName) with the arguments and the result in
// attachments in the wire format of 019 (Serializable.ToStream/FromStream: RSA for the login,
// the session key after it), framed with the envelope as the web services stand-in (stubs/Wse2)
// frames them. Answers are computed from data/magellan-proxy/magellan-proxy.json: users,
// classification trees, attribute dictionaries and ~20 series. A session is kept per cookie and
// expires after the idle time the login asked for: a call on an unknown or expired session is
// answered with a SOAP fault "Session has expired.", other errors with an ExceptionInfo result.
using System;
using System.Collections;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Net;
using System.Reflection;
using System.Security.Cryptography;
using System.Text;
using System.Xml.Linq;
using DI.Classes;
using LANBEFEN.Application;
using LANBEFEN.BaseClasses;
using LANBEFEN.BaseClasses.DIClient;
using LANBEFEN.BaseClasses.Searching;
using LANBEFEN.Persistence.Navigation;
using LANBEFEN.Persistence.Search;
using LANBEFEN.Timeseries;
using LANBEFEN.Timeseries.Utility;
using Microsoft.Web.Services2;
using Microsoft.Web.Services2.Attachments;
using Newtonsoft.Json.Linq;
using Timeseries = LANBEFEN.Timeseries.Timeseries;

namespace DataServices
{
    public class MagellanProxyHandler : ServiceHandler
    {
        const string Ns = "http://galtavex-belrobex.com/";
        const string SessionCookie = "magellan-session";
        const string SoapNs = "http://schemas.xmlsoap.org/soap/envelope/";

        class Session
        {
            public string Login;
            public SessionKeyClass Key;
            public TimeSpan Idle;
            public DateTime LastUsed;
        }

        static readonly RSACryptoServiceProvider Rsa = new RSACryptoServiceProvider(1024);
        static readonly Dictionary<string, Session> Sessions = new Dictionary<string, Session>();
        JObject _data;

        public override string Prefix { get { return "/magellan-proxy/"; } }

        JObject Data { get { return _data ?? (_data = JObject.Parse(ReadData("magellan-proxy.json"))); } }

        public override void Handle(HttpListenerContext context, string path)
        {
            var records = Frames.Read(context.Request.InputStream);
            var method = XDocument.Load(records[0].Stream).Descendants(XName.Get("name", Ns)).First().Value;
            var cookie = context.Request.Cookies[SessionCookie];
            Session session = null;
            lock (Sessions)
                if (cookie != null) Sessions.TryGetValue(cookie.Value, out session);

            if (method != "GetPublicKey" && method != "Login2" && Expired(session, cookie))
            {
                Fault(context, "Session has expired.");
                return;
            }

            object result;
            byte[] file = null;
            try
            {
                var call = Serializable.FromStream(records[1].Stream, Rsa, session == null ? null : session.Key, new Trace(false));
                var args = call.ac.Arguments ?? new object[0];
                if (method == "GetPublicKey") result = Rsa.ExportParameters(false);
                else if (method == "Login2") result = Login((LoginParameters)args[0], context);
                else result = Answer(method, args, session, out file);
            }
            catch (ApplicationException ex)
            {
                result = new ExceptionInfo { Message = ex.Message };
            }

            var reply = new List<Attachment> { new Attachment("application/octet-stream", Encode(method, result, session)) };
            if (file != null) reply.Add(new Attachment("application/octet-stream", new MemoryStream(file)));
            var envelope = "<?xml version=\"1.0\" encoding=\"utf-8\"?><soap:Envelope xmlns:soap=\"http://schemas.xmlsoap.org/soap/envelope/\">" +
                "<soap:Body><EntryPoint31Response xmlns=\"" + Ns + "\" /></soap:Body></soap:Envelope>";
            var body = new MemoryStream();
            Frames.Write(body, new[] { new Attachment("text/xml; charset=utf-8", new MemoryStream(Encoding.UTF8.GetBytes(envelope))) }, reply);
            context.Response.StatusCode = 200;
            context.Response.ContentType = SoapWebRequest.FramedContentType;
            context.Response.ContentLength64 = body.Length;
            body.WriteTo(context.Response.OutputStream);
        }

        /// <summary>The result in the method's compression and serialization; under the session key once there is one.</summary>
        static Stream Encode(string method, object result, Session session)
        {
            var declared = typeof(WorkspaceInterface2012).GetMethod(method);
            var compression = declared.GetCustomAttributes(typeof(CompressionAttribute), false).Cast<CompressionAttribute>().FirstOrDefault() ?? new CompressionAttribute();
            var serialization = declared.GetCustomAttributes(typeof(SerializationAttribute), false).Cast<SerializationAttribute>().FirstOrDefault() ?? new SerializationAttribute();
            var serializable = new Serializable(session == null ? EnumEncryptionType.None : EnumEncryptionType.SessionKey, compression.CompressionType, serialization.SerializationType);
            serializable.ac.Result = result;
            return serializable.ToStream(null, session == null ? null : session.Key, new Trace(false));
        }

        /// <summary>True for an unknown session or one idle past its time (which ends it); else marks it used.</summary>
        static bool Expired(Session session, Cookie cookie)
        {
            if (session == null) return true;
            lock (Sessions)
            {
                if (DateTime.UtcNow - session.LastUsed > session.Idle)
                {
                    Sessions.Remove(cookie.Value);
                    return true;
                }
                session.LastUsed = DateTime.UtcNow;
                return false;
            }
        }

        /// <summary>A SOAP 1.1 fault, as a SOAP server answers a call that fails: HTTP 500, the envelope alone.</summary>
        static void Fault(HttpListenerContext context, string message)
        {
            var envelope = new XDocument(new XElement(XName.Get("Envelope", SoapNs), new XAttribute(XNamespace.Xmlns + "soap", SoapNs),
                new XElement(XName.Get("Body", SoapNs), new XElement(XName.Get("Fault", SoapNs),
                    new XElement("faultcode", "soap:Server"), new XElement("faultstring", message), new XElement("detail")))));
            var body = new MemoryStream();
            Frames.Write(body, new[] { new Attachment("text/xml; charset=utf-8", new MemoryStream(Encoding.UTF8.GetBytes(envelope.ToString()))) });
            context.Response.StatusCode = 500;
            context.Response.ContentType = SoapWebRequest.FramedContentType;
            context.Response.ContentLength64 = body.Length;
            body.WriteTo(context.Response.OutputStream);
        }

        User Login(LoginParameters login, HttpListenerContext context)
        {
            if (!Data["users"].Any(u => (string)u["login"] == login.username && (string)u["password"] == login.password))
                throw new ApplicationException("Login failed: the user name or the password is not valid.");
            var id = Guid.NewGuid().ToString("N");
            lock (Sessions)
                Sessions[id] = new Session
                {
                    Login = login.username, Key = login.sessionKeyForXml, LastUsed = DateTime.UtcNow,
                    Idle = login.timeout > 0 ? TimeSpan.FromSeconds(login.timeout) : TimeSpan.FromMinutes(20)
                };
            context.Response.AppendCookie(new Cookie(SessionCookie, id, "/"));
            var user = new User { name = login.username, authenticated = true, clientVersion = login.clientVersion, timeout = login.timeout };
            // Each classification's cache file, under the name the classification itself carries.
            user.cachedObjectInfoCollection = new CachedObjectInfoCollection
            {
                cachedObjects = Data["classifications"].Select(c => new CachedObjectInfo
                {
                    name = (string)c["name"], classificationID = (ulong)c["id"], cachedObjectType = CachedObjectType.Classification,
                    timestamp = (string)Data["timestamp"], filename = FileName(c)
                }).ToArray()
            };
            return user;
        }

        object Answer(string method, object[] args, Session session, out byte[] file)
        {
            file = null;
            switch (method)
            {
                case "GetSystemSettings": return Settings();
                case "GetDictionaries": return Dictionaries();
                case "GetClassificationsInfo":
                    var answer = new Navigation();
                    foreach (Classification asked in ((Navigation)args[0]).classifications.classifications)
                        answer.classifications.addClassification(BuildClassification(ClassificationData(asked.ID)));
                    return answer;
                case "GetClassificationInfoBinary":
                    var c = BuildClassification(ClassificationData((ulong)args[0]));
                    file = ((MemoryStream)XmlSerializable.CompressBody(new XmlSerializable { Body = c })).ToArray();
                    return new BinaryFileResponse(c.FileName, null);
                case "GetVisibleNodes": return VisibleNodes((Navigation)args[0], (ulong)args[1]);
                case "ExecuteSearch": return Search((Search)args[0]);
                case "ExecuteSearchWithinResults": return SearchWithin((SearchWithinResults)args[0]);
                case "LoadTimeseries": return Load((TimeseriesCollection)args[0]);
                case "Logout":
                    lock (Sessions)
                        foreach (var key in Sessions.Where(s => s.Value == session).Select(s => s.Key).ToList()) Sessions.Remove(key);
                    return null;
                default: throw new ApplicationException("Method not served: " + method);
            }
        }

        DIDesktopGlobalsData Settings()
        {
            var settings = new DIDesktopGlobalsData { dbTypeH = (string)Data["histType"], dbMaxSeriesIndexCount = (int)Data["maxSeries"] };
            foreach (var p in (JObject)Data["attributeDictionaries"])
                settings.dbAttr2DictName.Add(new IntStringPair { Key = int.Parse(p.Key), Value = (string)p.Value });
            foreach (var p in (JObject)Data["seasonalAdjustment"])
                settings.dbSeasonalAdjustmentDictionary.Add(new IntStringPair { Key = int.Parse(p.Key), Value = (string)p.Value });
            settings.dbTrueFalseDictionary.Add(new BoolStringPair { Key = true, Value = "Yes" });
            settings.dbTrueFalseDictionary.Add(new BoolStringPair { Key = false, Value = "No" });
            return settings;
        }

        LANBEFEN.Application.Dictionaries Dictionaries()
        {
            var dictionaries = new LANBEFEN.Application.Dictionaries();
            foreach (var p in (JObject)Data["dictionaries"])
                dictionaries.add(p.Key, new Dictionary { Name = p.Key, items = p.Value.Select(v => (string)v).ToArray() });
            return dictionaries;
        }

        JToken ClassificationData(ulong id)
        {
            var found = Data["classifications"].FirstOrDefault(c => (ulong)c["id"] == id);
            if (found == null) throw new ApplicationException("Unknown classification: " + id);
            return found;
        }

        string FileName(JToken c)
        {
            return "classification" + c["id"] + "_" + Data["timestamp"];
        }

        Classification BuildClassification(JToken c)
        {
            Classification built;
            if ((bool?)c["list"] == true)
            {
                var list = new ClassificationList();
                foreach (var n in c["nodes"])
                    list.addItem(new ClassificationListItem { ID = (string)n["id"], Name = (string)n["name"], DS2KCode = (string)n["code"] ?? (string)n["id"] });
                built = list;
            }
            else
            {
                built = new ClassificationTree(BuildNode(c["nodes"][0]));
            }
            built.ID = (ulong)c["id"];
            built.id_dict = built.ID;
            built.name = (string)c["name"];
            built.timestamp = (string)Data["timestamp"];
            built.FileName = FileName(c);
            return built;
        }

        static ClassificationNode BuildNode(JToken n)
        {
            var node = new CategoryNode { ID = (string)n["id"], Name = (string)n["name"], DS2KCode = (string)n["code"] ?? (string)n["id"], Order = (int?)n["order"] ?? -1 };
            if (n["children"] != null)
                foreach (var child in n["children"]) node.addChild(BuildNode(child));
            return node;
        }

        /// <summary>Ids of a node and every node above it, by classification.</summary>
        Dictionary<string, string> Parents(ulong classification)
        {
            var parents = new Dictionary<string, string>();
            Action<JToken, string> walk = null;
            walk = (n, parent) =>
            {
                parents[(string)n["id"]] = parent;
                if (n["children"] != null) foreach (var child in n["children"]) walk(child, (string)n["id"]);
            };
            foreach (var n in ClassificationData(classification)["nodes"]) walk(n, null);
            return parents;
        }

        /// <summary>The nodes of a classification a series is filed under.</summary>
        static IEnumerable<string> Nodes(JToken s, ulong classification)
        {
            switch (classification)
            {
                case 1: return new[] { (string)s["geo"] };
                case 2: return s["sources"].Select(v => (string)v);
                case 3: return new[] { (string)s["concept"] };
                case 4: return new[] { (string)s["industry"] };
                case 5: return new[] { (string)s["freq"] };
                case 6: return s["banks"].Select(v => (string)v);
                case 7: return new[] { (string)s["type"] };
                default: return new string[0];
            }
        }

        IEnumerable<string> WithParents(IEnumerable<string> nodes, ulong classification)
        {
            var parents = Parents(classification);
            foreach (var node in nodes)
                for (var n = node; n != null; n = parents.ContainsKey(n) ? parents[n] : null) yield return n;
        }

        /// <summary>Series filed under a selected node (or under a node below one) of every classification selected.</summary>
        IEnumerable<JToken> Matching(IEnumerable<ClassificationSelection> selections, ulong except = 0)
        {
            var series = Data["series"].AsEnumerable();
            foreach (var selection in selections.Where(s => s.values.Count > 0))
            {
                var id = selection.classification.id_dict != 0 ? selection.classification.id_dict : selection.classification.ID;
                if (id == except) continue;
                var chosen = new HashSet<string>(selection.values.Cast<string>());
                series = series.Where(s => WithParents(Nodes(s, id), id).Any(chosen.Contains)).ToList();
            }
            return series;
        }

        static IEnumerable<ClassificationSelection> Selections(Navigation navigation)
        {
            return navigation.classifications.classifications.Cast<Classification>().Select(c =>
            {
                c.selection.classification = c;
                return c.selection;
            });
        }

        string[] VisibleNodes(Navigation navigation, ulong target)
        {
            return WithParents(Matching(Selections(navigation), target).SelectMany(s => Nodes(s, target)), target).Distinct().ToArray();
        }

        /// <summary>Every word of the keyword in a label or a mnemonic, without regard to case.</summary>
        static bool Matches(JToken s, string keywords)
        {
            if (string.IsNullOrWhiteSpace(keywords)) return true;
            var text = string.Join(" ", new[] { "g", "b", "short", "long", "explorer" }.Select(f => (string)s[f])).ToLowerInvariant();
            return keywords.ToLowerInvariant().Split(new[] { ' ' }, StringSplitOptions.RemoveEmptyEntries).All(text.Contains);
        }

        SearchResult Search(Search search)
        {
            var found = Matching(search.query.selections.Cast<ClassificationSelection>()).Where(s => Matches(s, search.metadata.keywords)).ToList();
            if (search.metadata.counts) return new SearchResult { count = found.Count };
            var max = (int)Data["maxSeries"];
            var index = new SearchIndex { count = found.Count, incomplete = found.Count > max };
            if (index.incomplete) index.message = "Only the first " + max + " of " + found.Count + " series are listed.";
            foreach (var s in found.Take(max)) index.series.add(Series(s, false));
            return index;
        }

        SearchResult SearchWithin(SearchWithinResults request)
        {
            var ids = new HashSet<ulong>(request.timeseriesIds.Cast<object>().Select(Convert.ToUInt64));
            var result = new SearchResult();
            foreach (var s in Data["series"].Where(s => ids.Contains((ulong)s["id"]) && Matches(s, request.keywords)))
                result.list.Add(new RankedTimeseriesId { id = (ulong)s["id"] });
            result.count = result.list.Count;
            return result;
        }

        TimeseriesCollection Load(TimeseriesCollection asked)
        {
            var loaded = new TimeseriesCollection();
            foreach (Timeseries ts in asked.series)
            {
                var s = Data["series"].FirstOrDefault(x => (ulong)x["id"] == ts.metadata.identifier.id);
                if (s != null) loaded.add(Series(s, true));
            }
            return loaded;
        }

        /// <summary>A node of a classification by its id, or null.</summary>
        JToken Node(ulong classification, string id)
        {
            Func<IEnumerable<JToken>, JToken> find = null;
            find = nodes => nodes == null ? null : nodes.Select(n => (string)n["id"] == id ? n : find(n["children"])).FirstOrDefault(n => n != null);
            return find(ClassificationData(classification)["nodes"]);
        }

        Timeseries Series(JToken s, bool withValues)
        {
            var code = (Frequency.FrequencyCode)(int)s["freq"];
            var values = s["values"].Select(v => (double)v).ToArray();
            var start = (DateTime)s["start"];
            var end = start;
            for (var i = 1; i < values.Length; i++) end = Frequency.GetNextDate(end, code);
            var banks = s["banks"].Select(v => (string)v).ToArray();

            var ts = new Timeseries();
            var identifier = ts.metadata.identifier;
            identifier.id = (ulong)s["id"];
            identifier.typeId = (string)s["type"];
            identifier.type = (string)Node(7, identifier.typeId)["code"];
            identifier.galtavex = new GALTAVEXIdentifier((string)Node(6, banks[0])["name"], (string)s["g"], new Frequency(code));
            identifier.belrobex = new BELROBEXIdentifier((string)s["b"]);
            var attributes = ts.metadata.attributes;
            attributes.startDate = start;
            attributes.endDate = end;
            attributes.frequency = (int)code;
            attributes.unit = (int)s["unit"];
            attributes.scale = (int)s["scale"];
            attributes.conversionMethod = (int)s["conv"];
            attributes.GALTAVEXDistribution = (int)s["dist"];
            attributes.seasonalAdjustment = (int)s["sa"];
            attributes.nominal_or_realId = (int)s["rn"];
            attributes.keyIndicator = (bool?)s["key"] ?? false;
            attributes.bankIds = banks;
            attributes.updateDate = new Timestamp((DateTime)s["updated"]);
            attributes.navigation.geography = (string)s["geo"];
            attributes.navigation.concept = (string)s["concept"];
            attributes.navigation.industry = (string)s["industry"];
            attributes.navigation.sourceIds = s["sources"].Select(v => (string)v).ToArray();
            attributes.navigation.sources = attributes.navigation.sourceIds.Select(id => (string)Node(2, id)["name"]).ToArray();
            ts.metadata.documentation.shortLabel = (string)s["short"];
            ts.metadata.documentation.longLabel = (string)s["long"];
            ts.metadata.documentation.explorerLabel = (string)s["explorer"];
            if (withValues) ts.data.vector.values = values;
            return ts;
        }
    }
}
