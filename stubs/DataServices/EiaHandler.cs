// Stand-in for the EIA open data API (v1): /category/, /series/, /search/ (keys checked against
// data/eia/data.json, errors answered with status 200 as {"data":{"error":...}}), the bulk
// manifest /bulk/manifest.txt and the bulk files it names (one JSON object a line: the series of a
// top category's tree, then its categories). Every answer is computed from data/eia/data.json.
using System;
using System.Collections.Generic;
using System.Linq;
using System.Net;
using System.Text.RegularExpressions;
using Newtonsoft.Json;
using Newtonsoft.Json.Linq;

namespace DataServices
{
    /// <summary>
    /// Handle serves the bulk manifest and bulk files without a key. For other paths it echoes
    /// every query pair except api_key and checks the key before it dispatches on the path.
    /// Category, Search and the series case all answer through Answer with status 200, errors
    /// included. SeriesObject shapes one series for both the series command and BulkFile, which
    /// gathers a top category's tree breadth-first. data.json is parsed again on each request.
    /// </summary>
    public class EiaHandler : ServiceHandler
    {
        public override string Prefix { get { return "/eia/"; } }

        public override void Handle(HttpListenerContext context, string path)
        {
            // Dates stay strings, as written in the data file.
            var data = JsonConvert.DeserializeObject<JObject>(ReadData("data.json"), new JsonSerializerSettings { DateParseHandling = DateParseHandling.None });
            var query = context.Request.QueryString;
            path = path.Trim('/');
            if (path == "bulk/manifest.txt")
            {
                var url = context.Request.Url;
                var bulkBase = url.GetLeftPart(UriPartial.Authority) + url.AbsolutePath.Substring(0, url.AbsolutePath.Length - "manifest.txt".Length);
                var dataset = new JObject();
                foreach (var c in data["categories"].Where(c => c["bulk"] != null))
                    dataset[(string)c["bulk"]] = new JObject
                    {
                        ["identifier"] = c["bulk"], ["title"] = c["name"], ["category_id"] = ((int)c["id"]).ToString(),
                        ["accessURL"] = bulkBase + c["bulk"] + ".txt", ["modified"] = data["updated"],
                    };
                Reply(context, 200, "text/plain", new JObject { ["dataset"] = dataset }.ToString(Formatting.None));
                return;
            }
            var bulkFile = Regex.Match(path, @"^bulk/(\w+)\.txt$");
            if (bulkFile.Success)
            {
                var top = data["categories"].FirstOrDefault(c => (string)c["bulk"] == bulkFile.Groups[1].Value);
                if (top == null)
                    Reply(context, 404, "text/plain", "Not found");
                else
                    Reply(context, 200, "text/plain", BulkFile(data, (int)top["id"]));
                return;
            }
            var request = new JObject { ["command"] = path };
            foreach (var name in query.AllKeys.Where(k => k != null && k != "api_key")) request[name] = query[name];
            if (!data["api_keys"].Values<string>().Contains(query["api_key"]))
            {
                Error(context, request, "invalid or missing api_key.");
                return;
            }
            switch (path)
            {
                case "category":
                    Category(context, data, request, query["category_id"]);
                    break;
                case "series":
                    var series = data["series"].FirstOrDefault(s => string.Equals((string)s["series_id"], query["series_id"], StringComparison.OrdinalIgnoreCase));
                    if (series == null)
                    {
                        Error(context, request, "invalid series_id. The series does not exist.");
                        return;
                    }
                    // Only num trims the observations; the start and end parameters of EIA's
                    // series command go into the echo but do not filter the data here.
                    int num;
                    var item = SeriesObject(data, series, "updated", int.TryParse(query["num"], out num) ? num : int.MaxValue);
                    Answer(context, new JObject { ["request"] = request, ["series"] = new JArray(item) });
                    break;
                case "search":
                    Search(context, data, query);
                    break;
                default:
                    Reply(context, 404, "text/plain", "Not found");
                    break;
            }
        }

        static void Answer(HttpListenerContext context, JObject reply)
        {
            Reply(context, 200, "application/json; charset=utf-8", reply.ToString(Formatting.None));
        }

        static void Error(HttpListenerContext context, JObject request, string message)
        {
            Answer(context, new JObject { ["request"] = request, ["data"] = new JObject { ["error"] = message } });
        }

        static void Category(HttpListenerContext context, JObject data, JObject request, string id)
        {
            var categories = data["categories"];
            int categoryId;
            var category = id == null ? categories.First(c => c["parent"].Type == JTokenType.Null)
                : int.TryParse(id, out categoryId) ? categories.FirstOrDefault(c => (int)c["id"] == categoryId) : null;
            if (category == null)
            {
                Error(context, request, "No category exists for category_id " + id + ".");
                return;
            }
            int cid = (int)category["id"];
            Answer(context, new JObject
            {
                ["request"] = request,
                ["category"] = new JObject
                {
                    ["category_id"] = cid,
                    ["parent_category_id"] = category["parent"].Type == JTokenType.Null ? null : category["parent"].ToString(),
                    ["name"] = category["name"],
                    ["notes"] = "",
                    ["childcategories"] = new JArray(categories.Where(c => (int?)c["parent"] == cid)
                        .Select(c => new JObject { ["category_id"] = c["id"], ["name"] = c["name"] })),
                    ["childseries"] = new JArray(data["series"].Where(s => (int)s["category"] == cid)
                        .Select(s => new JObject { ["series_id"] = s["series_id"], ["name"] = s["name"], ["f"] = s["f"], ["units"] = s["units"], ["updated"] = data["updated"] })),
                },
            });
        }

        static void Search(HttpListenerContext context, JObject data, System.Collections.Specialized.NameValueCollection query)
        {
            var term = query["search_term"];
            var value = (query["search_value"] ?? "").Trim('"').Trim();
            int rows, page;
            if (!int.TryParse(query["rows_per_page"], out rows) || rows <= 0) rows = 10;
            if (!int.TryParse(query["page_num"], out page) || page < 0) page = 0;
            Func<JToken, bool> match;
            if (term == "series_id")
            {
                var pattern = value.Contains("*") ? "^" + Regex.Escape(value).Replace(@"\*", ".*") + "$" : "^" + Regex.Escape(value);
                match = s => Regex.IsMatch((string)s["series_id"], pattern, RegexOptions.IgnoreCase);
            }
            else if (term == "name")
            {
                var words = value.ToLowerInvariant().Split(new[] { ' ' }, StringSplitOptions.RemoveEmptyEntries);
                match = s => words.Length > 0 && words.All(w => ((string)s["name"]).ToLowerInvariant().Contains(w));
            }
            else
            {
                match = s => false;
            }
            var found = data["series"].Where(match).ToList();
            Answer(context, new JObject
            {
                ["responseHeader"] = new JObject { ["status"] = 0 },
                ["response"] = new JObject
                {
                    ["numFound"] = found.Count,
                    ["start"] = page * rows,
                    ["docs"] = new JArray(found.Skip(page * rows).Take(rows)
                        .Select(s => new JObject { ["series_id"] = s["series_id"], ["name"] = new JArray(s["name"]) })),
                },
            });
        }

        static JObject SeriesObject(JObject data, JToken series, string updatedField, int num)
        {
            var obs = series["data"].ToList();
            return new JObject
            {
                ["series_id"] = series["series_id"],
                ["name"] = series["name"],
                ["units"] = series["units"],
                ["f"] = series["f"],
                ["copyright"] = "None",
                ["source"] = "EIA, U.S. Energy Information Administration",
                ["geography"] = "USA",
                ["start"] = obs.First()[0],
                ["end"] = obs.Last()[0],
                [updatedField] = data["updated"],
                ["data"] = new JArray(obs.Skip(Math.Max(0, obs.Count - num))),
            };
        }

        /// <summary>The series of the category's tree, then its categories, one object a line.</summary>
        static string BulkFile(JObject data, int topId)
        {
            var tree = new List<JToken>();
            var next = new Queue<int>(new[] { topId });
            while (next.Count > 0)
            {
                var id = next.Dequeue();
                var category = data["categories"].First(c => (int)c["id"] == id);
                tree.Add(category);
                foreach (var child in data["categories"].Where(c => (int?)c["parent"] == id)) next.Enqueue((int)child["id"]);
            }
            var ids = new HashSet<int>(tree.Select(c => (int)c["id"]));
            var lines = data["series"].Where(s => ids.Contains((int)s["category"]))
                .Select(s => SeriesObject(data, s, "last_updated", int.MaxValue).ToString(Formatting.None)).ToList();
            lines.AddRange(tree.Select(c => new JObject
            {
                ["category_id"] = c["id"].ToString(),
                ["parent_category_id"] = c["parent"].ToString(),
                ["name"] = c["name"],
                ["notes"] = "",
                ["childseries"] = new JArray(data["series"].Where(s => (int)s["category"] == (int)c["id"]).Select(s => s["series_id"])),
            }.ToString(Formatting.None)));
            return string.Join("\n", lines) + "\n";
        }
    }
}
