// Stand-in for the FRED web API that the FRED extension (009) calls: GET <endpoint>?...&file_type=json
// &api_key=K, answered in the service's JSON shapes and computed from data/fred/fred.json (the known
// keys, categories, sources, releases with the rule their publication dates follow, series with
// their vintages, tags in groups). realtime_start/realtime_end pick the vintage in force at the end
// of the window; tag_names keep the series holding every tag; order_by/sort_order, limit/offset
// apply. Errors are HTTP 400 with {error_code, error_message}.
using System;
using System.Collections.Generic;
using System.Collections.Specialized;
using System.Globalization;
using System.Linq;
using System.Net;
using System.Text.RegularExpressions;
using System.Web;
using Newtonsoft.Json;
using Newtonsoft.Json.Linq;

namespace DataServices
{
    public class FredHandler : ServiceHandler
    {
        public override string Prefix { get { return "/fred/"; } }

        class BadRequest : Exception
        {
            public BadRequest(string message) : base("Bad Request.  " + message) { }
        }

        class Request
        {
            public NameValueCollection Query;
            public JObject Data;
            public DateTime RealtimeStart, RealtimeEnd;

            public string this[string name] { get { return Query[name]; } }

            public int Int(string name, int missing)
            {
                int value;
                if (Query[name] == null) return missing;
                if (!int.TryParse(Query[name], out value)) throw new BadRequest("Variable " + name + " is not an integer.");
                return value;
            }

            public string[] TagNames
            {
                get { return (Query["tag_names"] ?? "").Split(new[] { ';' }, StringSplitOptions.RemoveEmptyEntries); }
            }
        }

        public override void Handle(HttpListenerContext context, string path)
        {
            var req = new Request { Query = HttpUtility.ParseQueryString(context.Request.Url.Query), Data = JObject.Parse(ReadData("fred.json")) };
            JObject reply;
            try
            {
                var key = req["api_key"];
                if (string.IsNullOrEmpty(key)) throw new BadRequest("No api_key was given.");
                if (!req.Data["api_keys"].Values<string>().Contains(key)) throw new BadRequest("The api_key given is not registered.");
                // Both window ends default to today here, on every endpoint. The FRED API uses
                // other defaults on some endpoints, such as the earliest and latest dates it
                // allows for series/vintagedates and release/dates. An unbounded call here
                // therefore sees only what is in force today.
                req.RealtimeStart = Date(req["realtime_start"], "realtime_start") ?? DateTime.Today;
                req.RealtimeEnd = Date(req["realtime_end"], "realtime_end") ?? DateTime.Today;
                reply = Answer(path.Trim('/').ToLowerInvariant(), req);
            }
            catch (BadRequest e)
            {
                Reply(context, 400, "application/json", new JObject { ["error_code"] = 400, ["error_message"] = e.Message }.ToString());
                return;
            }
            if (reply == null)
            {
                Reply(context, 404, "application/json", new JObject { ["error_code"] = 404, ["error_message"] = "Not Found" }.ToString());
                return;
            }
            reply.AddFirst(new JProperty("realtime_end", Text(req.RealtimeEnd)));
            reply.AddFirst(new JProperty("realtime_start", Text(req.RealtimeStart)));
            Reply(context, 200, "application/json; charset=UTF-8", reply.ToString(Formatting.None));
        }

        static JObject Answer(string endpoint, Request req)
        {
            var data = req.Data;
            switch (endpoint)
            {
                case "category":
                    {
                        var id = req.Int("category_id", 0);
                        // The root has no parent: it is not sent as its own parent.
                        var cat = id == 0 ? new JObject { ["id"] = 0, ["name"] = "Categories" } : CategoryJson(Category(data, id));
                        return new JObject { ["categories"] = new JArray(cat) };
                    }
                case "category/children":
                    {
                        var id = req.Int("category_id", 0);
                        if (id != 0) Category(data, id);
                        return Categories(data["categories"].Where(c => (int)c["parent_id"] == id));
                    }
                case "category/related":
                    {
                        var id = req.Int("category_id", 0);
                        var related = id == 0 ? new List<int>() : (Category(data, id)["related"] ?? new JArray()).Values<int>().ToList();
                        return Categories(data["categories"].Where(c => related.Contains((int)c["id"])));
                    }
                case "category/series":
                    return SeriesList(req, CategorySeries(req), "series_id");
                case "category/tags":
                    return TagList(req, CategorySeries(req).ToList(), null, false);
                case "category/related_tags":
                    {
                        var names = req.TagNames;
                        if (names.Length == 0) throw new BadRequest("Variable tag_names is not set.");
                        var series = CategorySeries(req).Where(s => names.All(Tags(s).Contains)).ToList();
                        return TagList(req, series, names, true);
                    }
                case "sources":
                    // The sources and releases lists come back whole and in file order in this
                    // stub. The FRED API also applies limit, offset, order_by and sort_order to
                    // them.
                    return Sources(data["sources"]);
                case "source/releases":
                    {
                        var id = (int)Find(data["sources"], "id", req.Int("source_id", -1), "source")["id"];
                        return Releases(data["releases"].Where(r => (int)r["source"] == id));
                    }
                case "releases":
                    return Releases(data["releases"]);
                case "release":
                    return Releases(new[] { Release(req) });
                case "release/sources":
                    {
                        var release = Release(req);
                        return Sources(data["sources"].Where(s => (int)s["id"] == (int)release["source"]));
                    }
                case "release/series":
                    return SeriesList(req, ReleaseSeries(req), "series_id");
                case "release/tags":
                    {
                        var names = req.TagNames;
                        return TagList(req, ReleaseSeries(req).ToList(), names.Length > 0 ? names : null, false);
                    }
                case "release/related_tags":
                    {
                        var names = req.TagNames;
                        if (names.Length == 0) throw new BadRequest("Variable tag_names is not set.");
                        var series = ReleaseSeries(req).Where(s => names.All(Tags(s).Contains)).ToList();
                        return TagList(req, series, names, true);
                    }
                case "releases/dates":
                    return ReleaseDates(req, data["releases"], true);
                case "release/dates":
                    return ReleaseDates(req, new[] { Release(req) }, false);
                case "series":
                    {
                        var s = Series(req);
                        return new JObject { ["seriess"] = new JArray(SeriesJson(s, Vintage(s, req))) };
                    }
                case "series/observations":
                    {
                        var s = Series(req);
                        // Every observation here comes from the single vintage in force at
                        // realtime_end, and each carries the window ends as its own realtime
                        // dates. The FRED API returns each value with the real-time period it
                        // held. It also honours observation_start, observation_end, units,
                        // frequency and sort_order, which this stub ignores.
                        var obs = ((JObject)Vintage(s, req)["obs"]).Properties().Select(p => new JObject
                        {
                            ["realtime_start"] = Text(req.RealtimeStart),
                            ["realtime_end"] = Text(req.RealtimeEnd),
                            ["date"] = p.Name,
                            ["value"] = p.Value
                        });
                        var page = Page(req, obs.ToList(), 100000);
                        return new JObject { ["count"] = obs.Count(), ["offset"] = req.Int("offset", 0), ["observations"] = new JArray(page) };
                    }
                case "series/search":
                    {
                        var text = req["search_text"];
                        if (string.IsNullOrEmpty(text)) throw new BadRequest("Variable search_text is not set.");
                        IEnumerable<JToken> found;
                        if (req["search_type"] == "series_id")
                        {
                            var pattern = new Regex("^" + Regex.Escape(text).Replace("\\*", ".*") + "$", RegexOptions.IgnoreCase);
                            found = data["series"].Where(s => pattern.IsMatch((string)s["id"]));
                        }
                        else
                        {
                            var words = text.ToLowerInvariant().Split(new[] { ' ' }, StringSplitOptions.RemoveEmptyEntries);
                            found = data["series"].Where(s => words.All(w => ((string)s["id"] + " " + s["title"] + " " + s["notes"]).ToLowerInvariant().Contains(w)));
                        }
                        return SeriesList(req, found, "search_rank");
                    }
                case "series/categories":
                    {
                        var s = Series(req);
                        return Categories(s["categories"].Select(id => Category(data, (int)id)));
                    }
                case "series/release":
                    {
                        var s = Series(req);
                        return Releases(data["releases"].Where(r => (int)r["id"] == (int)s["release"]));
                    }
                case "series/vintagedates":
                    {
                        // realtime_start is ignored here, so every vintage up to realtime_end is
                        // listed. The FRED API keeps only the vintage dates inside the window.
                        var dates = Series(req)["vintages"].Select(v => (string)v["date"]).Where(d => Parse(d) <= req.RealtimeEnd).ToList();
                        if (req["sort_order"] == "desc") dates.Reverse();
                        return new JObject { ["count"] = dates.Count, ["vintage_dates"] = new JArray(Page(req, dates, 10000)) };
                    }
                case "series/tags":
                    return TagList(req, new List<JToken> { Series(req) }, null, false);
                case "tags":
                    {
                        var names = req.TagNames;
                        var group = req["tag_group_id"];
                        // search_text is not read in this stub, unlike the FRED API, which filters
                        // tags by it.
                        var tags = data["tags"].Where(t => (names.Length == 0 || names.Contains((string)t["name"])) && (group == null || (string)t["group_id"] == group));
                        return TagJson(req, tags, data["series"].ToList());
                    }
            }
            return null;
        }

        // ---- categories, sources, releases

        static JToken Find(JToken list, string field, int id, string what)
        {
            var item = list.FirstOrDefault(x => (int)x[field] == id);
            if (item == null) throw new BadRequest("The " + what + " does not exist.");
            return item;
        }

        static JToken Category(JObject data, int id)
        {
            return Find(data["categories"], "id", id, "category");
        }

        static JToken Release(Request req)
        {
            return Find(req.Data["releases"], "id", req.Int("release_id", -1), "release");
        }

        static JObject CategoryJson(JToken c)
        {
            return new JObject { ["id"] = c["id"], ["name"] = c["name"], ["parent_id"] = c["parent_id"] };
        }

        static JObject Categories(IEnumerable<JToken> list)
        {
            return new JObject { ["categories"] = new JArray(list.Select(CategoryJson)) };
        }

        static JObject Sources(IEnumerable<JToken> list)
        {
            return new JObject { ["sources"] = new JArray(list.Select(s => new JObject { ["id"] = s["id"], ["name"] = s["name"], ["link"] = s["link"] })) };
        }

        static JObject Releases(IEnumerable<JToken> list)
        {
            // press_release is always true in this stub, while the FRED API reports it per
            // release.
            return new JObject { ["releases"] = new JArray(list.Select(r => new JObject { ["id"] = r["id"], ["name"] = r["name"], ["press_release"] = true, ["link"] = r["link"] })) };
        }

        /// <summary>The release's publication dates: from "since", every month or every n days.</summary>
        static IEnumerable<DateTime> PublicationDates(JToken release, DateTime from, DateTime to)
        {
            var since = Parse((string)release["since"]);
            var every = (string)release["every"];
            for (int k = 0; ; k++)
            {
                var d = every == "month" ? since.AddMonths(k) : since.AddDays(k * int.Parse(every));
                if (d > to) yield break;
                if (d >= from) yield return d;
            }
        }

        static JObject ReleaseDates(Request req, IEnumerable<JToken> releases, bool withNames)
        {
            var rows = releases.SelectMany(r => PublicationDates(r, req.RealtimeStart, req.RealtimeEnd).Select(d => new { r, d })).OrderBy(x => x.d).ThenBy(x => (int)x.r["id"]).ToList();
            if (req["sort_order"] == "desc") rows.Reverse();
            var list = rows.Select(x =>
            {
                var o = new JObject { ["release_id"] = x.r["id"] };
                if (withNames) o["release_name"] = x.r["name"];
                o["date"] = Text(x.d);
                return o;
            }).ToList();
            return new JObject { ["count"] = list.Count, ["offset"] = req.Int("offset", 0), ["release_dates"] = new JArray(Page(req, list, 10000)) };
        }

        // ---- series

        static JToken Series(Request req)
        {
            var id = req["series_id"] ?? "";
            var s = req.Data["series"].FirstOrDefault(x => (string)x["id"] == id);
            if (s == null || Vintage(s, req.RealtimeEnd) == null) throw new BadRequest("The series does not exist.");
            return s;
        }

        /// <summary>The vintage in force on that day: the last one published by then, or null.</summary>
        static JToken Vintage(JToken s, DateTime day)
        {
            return s["vintages"].LastOrDefault(v => Parse((string)v["date"]) <= day);
        }

        static JToken Vintage(JToken s, Request req)
        {
            return Vintage(s, req.RealtimeEnd);
        }

        static IEnumerable<string> Tags(JToken s)
        {
            return s["tags"].Values<string>();
        }

        static IEnumerable<JToken> CategorySeries(Request req)
        {
            var id = req.Int("category_id", 0);
            if (id != 0) Category(req.Data, id);
            return req.Data["series"].Where(s => s["categories"].Values<int>().Contains(id));
        }

        static IEnumerable<JToken> ReleaseSeries(Request req)
        {
            var id = (int)Release(req)["id"];
            return req.Data["series"].Where(s => (int)s["release"] == id);
        }

        static JObject SeriesJson(JToken s, JToken vintage)
        {
            var dates = ((JObject)vintage["obs"]).Properties().Select(p => p.Name).ToList();
            return new JObject
            {
                ["id"] = s["id"],
                ["title"] = s["title"],
                ["observation_start"] = dates.First(),
                ["observation_end"] = dates.Last(),
                ["frequency"] = s["frequency"],
                ["frequency_short"] = s["frequency_short"],
                ["units"] = s["units"],
                ["units_short"] = s["units_short"],
                ["seasonal_adjustment"] = s["seasonal_adjustment"],
                ["seasonal_adjustment_short"] = s["seasonal_adjustment_short"],
                ["last_updated"] = vintage["last_updated"],
                ["popularity"] = s["popularity"],
                ["group_popularity"] = s["group_popularity"],
                ["notes"] = s["notes"]
            };
        }

        static readonly Dictionary<string, int> PerYear = new Dictionary<string, int> { { "D", 260 }, { "W", 52 }, { "BW", 26 }, { "M", 12 }, { "Q", 4 }, { "SA", 2 }, { "A", 1 } };

        /// <summary>Series known at the end of the window, holding every tag of tag_names, in order and paged.</summary>
        static JObject SeriesList(Request req, IEnumerable<JToken> series, string defaultOrder)
        {
            var names = req.TagNames;
            var rows = series.Where(s => names.All(Tags(s).Contains))
                .Select(s => Vintage(s, req) == null ? null : SeriesJson(s, Vintage(s, req))).Where(j => j != null).ToList();
            var orderBy = req["order_by"] ?? defaultOrder;
            var descending = (req["sort_order"] ?? (orderBy == "search_rank" ? "desc" : "asc")) == "desc";
            Func<JObject, IComparable> key;
            switch (orderBy)
            {
                case "series_id": key = j => (string)j["id"]; break;
                case "title": key = j => (string)j["title"]; break;
                case "last_updated": key = j => (string)j["last_updated"]; break;
                case "observation_start": key = j => (string)j["observation_start"]; break;
                case "observation_end": key = j => (string)j["observation_end"]; break;
                case "frequency": key = j => PerYear[(string)j["frequency_short"]]; break;
                // search_rank sorts by popularity in this stub, whereas the FRED API ranks
                // full-text matches by their relevance to search_text.
                case "popularity": case "search_rank": key = j => (int)j["popularity"]; break;
                case "group_popularity": key = j => (int)j["group_popularity"]; break;
                default: throw new BadRequest("Variable order_by can not be " + orderBy + ".");
            }
            rows = (descending ? rows.OrderByDescending(key) : rows.OrderBy(key)).ToList();
            return new JObject
            {
                ["order_by"] = orderBy,
                ["sort_order"] = descending ? "desc" : "asc",
                ["count"] = rows.Count,
                ["offset"] = req.Int("offset", 0),
                ["limit"] = req.Int("limit", 1000),
                ["seriess"] = new JArray(Page(req, rows, 1000))
            };
        }

        // ---- tags

        /// <summary>
        /// The tags that the given series hold, counted over them. only keeps those names; with
        /// dropNamed the named tags are left out instead.
        /// </summary>
        static JObject TagList(Request req, List<JToken> series, string[] only, bool dropNamed)
        {
            var held = series.SelectMany(Tags).Distinct().ToList();
            var tags = req.Data["tags"].Where(t => held.Contains((string)t["name"]) &&
                (only == null || (dropNamed ? !only.Contains((string)t["name"]) : only.Contains((string)t["name"]))));
            return TagJson(req, tags, series);
        }

        static JObject TagJson(Request req, IEnumerable<JToken> tags, List<JToken> series)
        {
            var rows = tags.Select(t => new JObject
            {
                ["name"] = t["name"],
                ["group_id"] = t["group_id"],
                ["notes"] = t["notes"],
                ["popularity"] = t["popularity"],
                ["series_count"] = series.Count(s => Tags(s).Contains((string)t["name"]))
            }).ToList();
            var orderBy = req["order_by"] ?? "series_count";
            Func<JObject, IComparable> key;
            switch (orderBy)
            {
                case "series_count": key = j => (int)j["series_count"]; break;
                case "popularity": key = j => (int)j["popularity"]; break;
                case "name": key = j => (string)j["name"]; break;
                case "group_id": key = j => (string)j["group_id"]; break;
                default: throw new BadRequest("Variable order_by can not be " + orderBy + ".");
            }
            rows = (req["sort_order"] == "desc" ? rows.OrderByDescending(key) : rows.OrderBy(key)).ThenBy(j => (string)j["name"]).ToList();
            return new JObject
            {
                ["order_by"] = orderBy,
                ["sort_order"] = req["sort_order"] ?? "asc",
                ["count"] = rows.Count,
                ["offset"] = req.Int("offset", 0),
                ["limit"] = req.Int("limit", 1000),
                ["tags"] = new JArray(Page(req, rows, 1000))
            };
        }

        // ---- helpers

        static IEnumerable<T> Page<T>(Request req, List<T> rows, int maxLimit)
        {
            var limit = req.Int("limit", maxLimit);
            var offset = req.Int("offset", 0);
            if (limit < 1 || limit > maxLimit) throw new BadRequest("Variable limit is not between 1 and " + maxLimit + ".");
            if (offset < 0) throw new BadRequest("Variable offset is not 0 or more.");
            return rows.Skip(offset).Take(limit);
        }

        static DateTime Parse(string text)
        {
            return DateTime.ParseExact(text, "yyyy-MM-dd", CultureInfo.InvariantCulture);
        }

        static DateTime? Date(string text, string name)
        {
            if (text == null) return null;
            DateTime d;
            if (!DateTime.TryParseExact(text, "yyyy-MM-dd", CultureInfo.InvariantCulture, DateTimeStyles.None, out d))
                throw new BadRequest("Variable " + name + " is not a date in the form yyyy-mm-dd.");
            return d;
        }

        static string Text(DateTime d)
        {
            return d.ToString("yyyy-MM-dd", CultureInfo.InvariantCulture);
        }
    }
}
