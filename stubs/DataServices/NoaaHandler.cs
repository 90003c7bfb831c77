// Stand-in for the climate data web service (v2 JSON API) that 014 ZallaTor reads, under /noaa/.
// Not the service's code: answers are computed from data/noaa/noaa.json (datasets, location
// categories, locations, stations, data types, and per station/data type/dataset value lists where
// an empty entry is a missing day or month). Every request needs a non-empty "token" header.
// Lists answer {"metadata":{"resultset":{offset,count,limit}},"results":[...]} with 1-based
// offsets, or {} when nothing matches.
using System;
using System.Collections.Generic;
using System.Collections.Specialized;
using System.Globalization;
using System.Linq;
using System.Net;
using System.Web;
using Newtonsoft.Json.Linq;

namespace DataServices
{
    public class NoaaHandler : ServiceHandler
    {
        public override string Prefix { get { return "/noaa/"; } }

        class Obs { public string Station, DataType, Dataset; public DateTime Date; public double Value; }

        JObject db;
        List<Obs> observations;

        void Load()
        {
            if (db != null) return;
            var data = JObject.Parse(ReadData("noaa.json"));
            var obs = new List<Obs>();
            foreach (var s in data["series"])
            {
                var monthly = (string)s["dataset"] == "GSOM";
                var date = DateTime.Parse((string)s["start"], CultureInfo.InvariantCulture);
                foreach (var v in ((string)s["values"]).Split(','))
                {
                    if (v.Length > 0)
                        obs.Add(new Obs { Station = (string)s["station"], DataType = (string)s["datatype"], Dataset = (string)s["dataset"], Date = date, Value = double.Parse(v, CultureInfo.InvariantCulture) });
                    date = monthly ? date.AddMonths(1) : date.AddDays(1);
                }
            }
            observations = obs;
            db = data;
        }

        public override void Handle(HttpListenerContext context, string path)
        {
            Load();
            if (string.IsNullOrEmpty(context.Request.Headers["token"]))
            {
                Reply(context, 400, "application/json", "{\"status\":\"400\",\"message\":\"Token parameter is required.\"}");
                return;
            }
            var q = HttpUtility.ParseQueryString(context.Request.Url.Query);
            var parts = path.Trim('/').Split(new[] { '/' }, 2);
            var id = parts.Length > 1 ? parts[1] : null;
            IEnumerable<JObject> results;
            switch (parts[0])
            {
                case "datasets": results = Datasets(q); break;
                case "locationcategories": results = LocationCategories(q); break;
                case "locations": results = Locations(q); break;
                case "stations": results = Stations(q, id == null); break;
                case "datatypes": results = DataTypes(q); break;
                case "data": ReplyList(context, q, Data(q), "date"); return;
                default: Reply(context, 404, "application/json", "{}"); return;
            }
            if (id != null)
            {
                var one = results.FirstOrDefault(r => string.Equals((string)r["id"], id, StringComparison.OrdinalIgnoreCase));
                Reply(context, 200, "application/json", one == null ? "{}" : one.ToString());
                return;
            }
            ReplyList(context, q, results, "id");
        }

        static string[] Values(NameValueCollection q, string name)
        {
            return q.GetValues(name) ?? new string[0];
        }

        static bool Is(string a, string b) { return string.Equals(a, b, StringComparison.OrdinalIgnoreCase); }

        static DateTime? DateOf(NameValueCollection q, string name)
        {
            var s = q[name];
            if (string.IsNullOrEmpty(s)) return null;
            return DateTime.Parse(s, CultureInfo.InvariantCulture);
        }

        IEnumerable<JToken> Table(string name) { return db[name]; }

        IEnumerable<Obs> InDataset(NameValueCollection q)
        {
            var ds = Values(q, "datasetid");
            return observations.Where(o => ds.Length == 0 || ds.Any(d => Is(d, o.Dataset)));
        }

        bool StationIn(string station, string location)
        {
            return Table("stations").Any(s => Is((string)s["id"], station) && s["locations"].Any(l => Is((string)l, location)));
        }

        static JObject Span(JObject item, IEnumerable<Obs> obs)
        {
            item["mindate"] = obs.Min(o => o.Date).ToString("yyyy-MM-dd");
            item["maxdate"] = obs.Max(o => o.Date).ToString("yyyy-MM-dd");
            // Coverage is left as stored, or set to 1 when the entry has none, rather than
            // computed from the observations. The real service reports each item's own fraction
            // between 0 and 1.
            item["datacoverage"] = item["datacoverage"] ?? 1;
            return item;
        }

        IEnumerable<JObject> Datasets(NameValueCollection q)
        {
            // Every query parameter is ignored here, so the full list comes back. The real
            // /datasets endpoint narrows its list by datatypeid, locationid, stationid, startdate
            // and enddate.
            return Table("datasets").Select(d => (JObject)d.DeepClone());
        }

        IEnumerable<JObject> LocationCategories(NameValueCollection q)
        {
            var obs = InDataset(q).ToList();
            return Table("locationcategories")
                .Where(c => Table("locations").Any(l => Is((string)l["category"], (string)c["id"]) && obs.Any(o => StationIn(o.Station, (string)l["id"]))))
                .Select(c => (JObject)c.DeepClone());
        }

        IEnumerable<JObject> Locations(NameValueCollection q)
        {
            var category = q["locationcategoryid"];
            foreach (var l in Table("locations"))
            {
                if (category != null && !Is((string)l["category"], category)) continue;
                var obs = InDataset(q).Where(o => StationIn(o.Station, (string)l["id"])).ToList();
                if (obs.Count == 0) continue;
                var item = Span((JObject)l.DeepClone(), obs);
                item.Remove("category");
                yield return item;
            }
        }

        IEnumerable<JObject> Stations(NameValueCollection q, bool filtered)
        {
            var locations = Values(q, "locationid");
            var datatypes = Values(q, "datatypeid");
            var start = DateOf(q, "startdate");
            var end = DateOf(q, "enddate");
            foreach (var s in Table("stations"))
            {
                var id = (string)s["id"];
                var obs = (filtered ? InDataset(q) : observations).Where(o => Is(o.Station, id)).ToList();
                if (obs.Count == 0) continue;
                if (filtered)
                {
                    if (locations.Length > 0 && !locations.Any(l => StationIn(id, l))) continue;
                    if (!datatypes.All(t => obs.Any(o => Is(o.DataType, t)))) continue;
                    if (start != null && obs.Max(o => o.Date) < start) continue;
                    if (end != null && obs.Min(o => o.Date) > end) continue;
                }
                var item = Span((JObject)s.DeepClone(), obs);
                item.Remove("locations");
                yield return item;
            }
        }

        // With several locations or stations, only the data types that every one of them reports.
        IEnumerable<JObject> DataTypes(NameValueCollection q)
        {
            var places = Values(q, "locationid").Select(l => (Func<Obs, bool>)(o => StationIn(o.Station, l)))
                .Concat(Values(q, "stationid").Select(s => (Func<Obs, bool>)(o => Is(o.Station, s)))).ToList();
            foreach (var t in Table("datatypes"))
            {
                var obs = InDataset(q).Where(o => Is(o.DataType, (string)t["id"])).ToList();
                if (obs.Count == 0 || !places.All(p => obs.Any(p))) continue;
                yield return Span((JObject)t.DeepClone(), obs);
            }
        }

        IEnumerable<JObject> Data(NameValueCollection q)
        {
            var stations = Values(q, "stationid");
            var datatypes = Values(q, "datatypeid");
            var locations = Values(q, "locationid");
            // A missing startdate or enddate leaves that side of the range open, and datasetid may
            // be absent. The real service requires datasetid, startdate and enddate on /data and
            // refuses a request without them.
            var start = DateOf(q, "startdate") ?? DateTime.MinValue;
            var end = DateOf(q, "enddate") ?? DateTime.MaxValue;
            return InDataset(q)
                .Where(o => o.Date >= start && o.Date <= end)
                .Where(o => stations.Length == 0 || stations.Any(s => Is(s, o.Station)))
                .Where(o => datatypes.Length == 0 || datatypes.Any(t => Is(t, o.DataType)))
                .Where(o => locations.Length == 0 || locations.Any(l => StationIn(o.Station, l)))
                .OrderBy(o => o.Date).ThenBy(o => o.Station).ThenBy(o => o.DataType)
                .Select(o => new JObject(
                    new JProperty("date", o.Date.ToString("yyyy-MM-dd'T'HH:mm:ss")),
                    new JProperty("datatype", o.DataType),
                    new JProperty("station", o.Station),
                    new JProperty("attributes", ",,N,"),
                    new JProperty("value", o.Value == Math.Floor(o.Value) ? (JToken)(long)o.Value : o.Value)));
        }

        void ReplyList(HttpListenerContext context, NameValueCollection q, IEnumerable<JObject> results, string defaultSort)
        {
            var list = results.ToList();
            var field = q["sortfield"] ?? defaultSort;
            if (field != defaultSort || q["sortorder"] != null)
            {
                list = list.OrderBy(r => (string)r[field] ?? "", StringComparer.OrdinalIgnoreCase).ToList();
                if (Is(q["sortorder"], "desc")) list.Reverse();
            }
            var offset = Math.Max(1, int.Parse(q["offset"] ?? "1"));
            var limit = Math.Min(1000, int.Parse(q["limit"] ?? "25"));
            var page = list.Skip(offset - 1).Take(limit).ToList();
            if (page.Count == 0)
            {
                Reply(context, 200, "application/json", "{}");
                return;
            }
            var answer = new JObject(
                new JProperty("metadata", new JObject(new JProperty("resultset", new JObject(
                    new JProperty("offset", offset), new JProperty("count", list.Count), new JProperty("limit", limit))))),
                new JProperty("results", new JArray(page)));
            Reply(context, 200, "application/json", answer.ToString());
        }
    }
}
