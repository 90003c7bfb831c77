// Stand-in for the ObreNex data service that AllatiaObreNex (013) reads. POST /apikey with the form
// username=U&password=P signs in and answers a new key as plain text (one live key a user: a new
// sign-in retires the old one; a key also expires after keyLifetimeSeconds). Every GET needs a live
// apikey, else 401 {errorCode: INVALID_API_KEY, errorMessage}. GET /meta lists the namespaces,
// /{ns}/meta their entities, /{ns}/{entity}/meta an entity's fields, and /{ns}/{entity}/timeseries
// and /latest its rows: filtered by every other parameter that names a field, from/to on the date
// key, sorted by date (descending=true turns it), latest = the last row of each lookup-field key,
// then limit, fields (the listed ones only) and inline (reference ids replaced by the entity's row).
// Answers are computed from data/obrenex/obrenex.json.
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Net;
using System.Web;
using Newtonsoft.Json;
using Newtonsoft.Json.Linq;

namespace DataServices
{
    /// <summary>
    /// Answers the data service's requests from a JSON file that is read again on every call. A
    /// POST to apikey with a matching user and password stores a new random key and its issue time
    /// in static tables that all requests share under one lock, and makes it that user's only live
    /// key. Every other request passes only with the user's latest key while it is younger than the
    /// data's lifetime. The path then picks namespace, entity or field metadata, or rows. Rows
    /// filters rows on the query names that are not reserved, and on from/to compared as ordinal
    /// strings, then sorts by date. For latest it keeps the last row for each lookup-field key, and
    /// it then reverses, limits, projects and inlines references recursively.
    /// </summary>
    public class ObreNexHandler : ServiceHandler
    {
        public override string Prefix { get { return "/obrenex/"; } }

        static readonly object Sync = new object();
        static readonly Dictionary<string, KeyValuePair<string, DateTime>> Keys = new Dictionary<string, KeyValuePair<string, DateTime>>();
        static readonly Dictionary<string, string> LiveKey = new Dictionary<string, string>();
        static readonly string[] Reserved = { "apikey", "format", "dateformat", "descending", "fields", "limit", "inline", "from", "to" };

        public override void Handle(HttpListenerContext context, string path)
        {
            var data = JObject.Load(new JsonTextReader(new StringReader(ReadData("obrenex.json"))) { DateParseHandling = DateParseHandling.None });
            var parts = path.Trim('/').Split(new[] { '/' }, StringSplitOptions.RemoveEmptyEntries);
            if (parts.Length == 1 && parts[0] == "apikey" && context.Request.HttpMethod == "POST")
            {
                SignIn(context, data);
                return;
            }
            if (!KeyIsLive(context.Request.QueryString["apikey"], (int)data["keyLifetimeSeconds"]))
            {
                Error(context, 401, "INVALID_API_KEY", "The API key is invalid or has expired.");
                return;
            }

            var namespaces = (JArray)data["namespaces"];
            if (parts.Length == 1 && parts[0] == "meta")
            {
                Json(context, new JArray(namespaces.Select(n => new JObject { ["namespace"] = n["namespace"], ["name"] = n["name"], ["description"] = n["description"] })));
                return;
            }
            var ns = parts.Length >= 2 ? namespaces.FirstOrDefault(n => (string)n["namespace"] == parts[0]) : null;
            var entity = ns != null && parts.Length == 3 ? ns["entities"].FirstOrDefault(e => (string)e["name"] == parts[1]) : null;
            if (ns != null && parts.Length == 2 && parts[1] == "meta")
            {
                Json(context, new JArray(ns["entities"].Select(e =>
                {
                    var meta = (JObject)e.DeepClone();
                    meta.Remove("fields");
                    meta.Remove("rows");
                    return meta;
                })));
                return;
            }
            if (entity == null)
            {
                Error(context, 404, "NOT_FOUND", "No such namespace or entity: " + path);
                return;
            }
            switch (parts[2])
            {
                case "meta":
                    Json(context, entity["fields"]);
                    break;
                case "timeseries":
                case "latest":
                    Json(context, Rows(context.Request.QueryString, ns, entity, parts[2] == "latest"));
                    break;
                default:
                    Error(context, 404, "NOT_FOUND", "No such resource: " + path);
                    break;
            }
        }

        static void SignIn(HttpListenerContext context, JObject data)
        {
            var form = HttpUtility.ParseQueryString(ReadBody(context));
            var user = form["username"] ?? "";
            var password = (string)data["users"][user];
            if (password == null || password != form["password"])
            {
                Error(context, 401, "INVALID_CREDENTIALS", "Invalid user name or password.");
                return;
            }
            var key = Guid.NewGuid().ToString("N");
            lock (Sync)
            {
                Keys[key] = new KeyValuePair<string, DateTime>(user, DateTime.UtcNow);
                LiveKey[user] = key;
            }
            Reply(context, 200, "text/plain", key);
        }

        static bool KeyIsLive(string key, int lifetimeSeconds)
        {
            lock (Sync)
            {
                KeyValuePair<string, DateTime> issued;
                return key != null && Keys.TryGetValue(key, out issued) && LiveKey[issued.Key] == key
                    && (DateTime.UtcNow - issued.Value).TotalSeconds < lifetimeSeconds;
            }
        }

        static JArray Rows(System.Collections.Specialized.NameValueCollection query, JToken ns, JToken entity, bool latest)
        {
            var dateField = (entity["timeSeriesKeys"] ?? new JArray()).Select(k => (string)k).LastOrDefault(k => k != "id") ?? "asOf";
            var from = query["from"];
            var to = query["to"];
            var filters = query.AllKeys.Where(k => k != null && !Reserved.Contains(k)).ToList();
            var rows = entity["rows"].Cast<JObject>()
                .Where(r => filters.All(f => r[f] != null && r[f].ToString() == query[f]))
                .Where(r => (from == null || string.CompareOrdinal((string)r[dateField], from) >= 0) && (to == null || string.CompareOrdinal((string)r[dateField], to) <= 0))
                .OrderBy(r => (string)r[dateField], StringComparer.Ordinal).ToList();
            if (latest)
            {
                var lookups = entity["fields"].Where(f => (bool)f["lookupField"]).Select(f => (string)f["name"]).ToList();
                rows = rows.GroupBy(r => string.Join("\n", lookups.Select(l => (string)r[l]))).Select(g => g.Last()).ToList();
            }
            if (query["descending"] == "true") rows.Reverse();
            if (query["limit"] != null) rows = rows.Take(int.Parse(query["limit"])).ToList();

            var fields = query["fields"] == null ? null : query["fields"].Split(',');
            var inline = (query["inline"] ?? "").Split(new[] { ',' }, StringSplitOptions.RemoveEmptyEntries);
            return new JArray(rows.Select(r =>
            {
                var row = fields == null ? (JObject)r.DeepClone() : new JObject(fields.Where(f => r[f] != null).Select(f => new JProperty(f, r[f])));
                Inline(row, ns, inline);
                return row;
            }));
        }

        // Replaces a reference such as "batch": "NYCLOSE" by the Batch entity's row with that id.
        static void Inline(JObject row, JToken ns, string[] entities)
        {
            foreach (var name in entities)
            {
                var field = char.ToLowerInvariant(name[0]) + name.Substring(1);
                var target = ns["entities"].FirstOrDefault(e => (string)e["name"] == name);
                if (target == null || row[field] == null || row[field].Type != JTokenType.String) continue;
                var referenced = target["rows"].FirstOrDefault(r => (string)r["id"] == (string)row[field]);
                if (referenced == null) continue;
                var copy = (JObject)referenced.DeepClone();
                Inline(copy, ns, entities);
                row[field] = copy;
            }
        }

        static void Json(HttpListenerContext context, JToken body)
        {
            Reply(context, 200, "application/json", body.ToString(Formatting.None));
        }

        static void Error(HttpListenerContext context, int status, string code, string message)
        {
            Reply(context, status, "application/json", new JObject { ["errorCode"] = code, ["errorMessage"] = message }.ToString(Formatting.None));
        }
    }
}
