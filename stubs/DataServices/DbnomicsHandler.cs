// Stand-in for the DBnomics web API (v22) under /dbnomics/: /providers, /search, /datasets/{prov},
// /datasets/{prov}/{ds}, /series/{prov}/{ds} (limit, offset, q, dimensions JSON filter) and
// /series/{prov}/{ds}/{series} (metadata / observations), computed from data/dbnomics/dbnomics.json.
// A series code is its dimension values joined with "." in the dataset's dimension order; its name
// joins the values' labels; its periods count on from "start" at the series' frequency. Unknown
// providers, datasets and series give 404 with a message.
using System;
using System.Collections.Generic;
using System.Collections.Specialized;
using System.Linq;
using System.Net;
using System.Web;
using Newtonsoft.Json.Linq;

namespace DataServices
{
    /// <summary>
    /// Handle splits the path into segments and looks up the provider and dataset from the second
    /// and third. It then walks one chain of checks that either builds the reply or sets an error
    /// message. Listing endpoints go through Page, which counts all matches before it applies limit
    /// and offset. SeriesDoc derives a series document from the series code alone, using
    /// Dimensions, the labels and Periods. Filter builds such a document for every series before it
    /// tests q and the dimensions filter. The data file is parsed again on each request.
    /// </summary>
    public class DbnomicsHandler : ServiceHandler
    {
        public override string Prefix { get { return "/dbnomics/"; } }

        /// <summary>
        /// Only M, Q and A are named, so a series whose FREQ is any other code throws on the lookup
        /// in SeriesDoc, whereas DBnomics also serves daily, weekly and other frequencies.
        /// </summary>
        static readonly Dictionary<string, string> Frequencies = new Dictionary<string, string>
        {
            { "M", "monthly" }, { "Q", "quarterly" }, { "A", "annual" }
        };

        public override void Handle(HttpListenerContext context, string path)
        {
            var parts = path.Split(new[] { '/' }, StringSplitOptions.RemoveEmptyEntries).Select(Uri.UnescapeDataString).ToArray();
            var query = HttpUtility.ParseQueryString(context.Request.Url.Query);
            var data = JObject.Parse(ReadData("dbnomics.json"));
            string error = null;
            JObject reply = null;
            var providers = (JArray)data["providers"];
            var provider = parts.Length > 1 ? providers.FirstOrDefault(p => (string)p["code"] == parts[1]) : null;
            var dataset = provider != null && parts.Length > 2 ? provider["datasets"].FirstOrDefault(d => (string)d["code"] == parts[2]) : null;

            if (parts.Length == 1 && parts[0] == "providers")
                reply = new JObject { ["providers"] = Page(providers.Select(p => new JObject { ["code"] = p["code"], ["name"] = p["name"] }), query, 1000) };
            else if (parts.Length == 1 && parts[0] == "search")
                reply = new JObject { ["results"] = Page(Search(providers, query["q"] ?? ""), query, 10) };
            else if (parts.Length < 2 || (parts[0] != "datasets" && parts[0] != "series"))
                error = "Unknown endpoint: " + path;
            else if (provider == null)
                error = "Provider not found: " + parts[1];
            else if (parts[0] == "datasets" && parts.Length == 2)
                reply = new JObject { ["datasets"] = Page(provider["datasets"].Select(d => new JObject { ["code"] = d["code"], ["name"] = d["name"] }), query, 50) };
            else if (dataset == null)
                error = "Dataset not found: " + parts[1] + "/" + parts[2];
            else if (parts[0] == "datasets")
                reply = new JObject { ["datasets"] = new JObject { ["num_found"] = 1, ["docs"] = new JArray(DatasetDoc(provider, dataset)) } };
            else if (parts.Length == 3)
                reply = new JObject { ["series"] = Page(Filter(provider, dataset, query), query, 50) };
            else
            {
                var series = dataset["series"].FirstOrDefault(s => (string)s["code"] == parts[3]);
                if (series == null)
                    error = "Series not found: " + string.Join("/", parts.Skip(1));
                else
                    reply = new JObject
                    {
                        ["dataset"] = DatasetDoc(provider, dataset),
                        ["series"] = new JObject { ["num_found"] = 1, ["docs"] = new JArray(SeriesDoc(provider, dataset, series, query["observations"] == "true" || query["observations"] == "1")) }
                    };
            }

            if (error != null)
            {
                // The status line carries the message too: the extension reports that text.
                var bytes = System.Text.Encoding.UTF8.GetBytes(new JObject { ["message"] = error }.ToString());
                context.Response.StatusCode = 404;
                context.Response.StatusDescription = error;
                context.Response.ContentType = "application/json";
                context.Response.OutputStream.Write(bytes, 0, bytes.Length);
            }
            else
                Reply(context, 200, "application/json", reply.ToString());
        }

        static JObject Page(IEnumerable<JObject> docs, NameValueCollection query, int defaultLimit)
        {
            var all = docs.ToList();
            int limit, offset;
            if (!int.TryParse(query["limit"], out limit)) limit = defaultLimit;
            if (!int.TryParse(query["offset"], out offset)) offset = 0;
            return new JObject { ["num_found"] = all.Count, ["limit"] = limit, ["offset"] = offset, ["docs"] = new JArray(all.Skip(offset).Take(limit)) };
        }

        static bool Matches(string text, string q)
        {
            return q.Split(new[] { ' ' }, StringSplitOptions.RemoveEmptyEntries).All(w => text.IndexOf(w, StringComparison.OrdinalIgnoreCase) >= 0);
        }

        // Datasets whose provider or own code and name hold every word of q.
        static IEnumerable<JObject> Search(JArray providers, string q)
        {
            return from p in providers
                   from d in p["datasets"]
                   where Matches(p["code"] + " " + p["name"] + " " + d["code"] + " " + d["name"], q)
                   select new JObject
                   {
                       ["provider_code"] = p["code"], ["provider_name"] = p["name"],
                       ["code"] = d["code"], ["name"] = d["name"], ["nb_series"] = d["series"].Count()
                   };
        }

        static JObject DatasetDoc(JToken provider, JToken dataset)
        {
            return new JObject
            {
                ["provider_code"] = provider["code"], ["code"] = dataset["code"], ["name"] = dataset["name"],
                ["dimensions_codes_order"] = dataset["dimensions_codes_order"],
                ["dimensions_labels"] = dataset["dimensions_labels"],
                ["dimensions_values_labels"] = dataset["dimensions_values_labels"]
            };
        }

        static JObject Dimensions(JToken dataset, JToken series)
        {
            var values = ((string)series["code"]).Split('.');
            var order = dataset["dimensions_codes_order"].Values<string>().ToList();
            var dims = new JObject();
            for (int i = 0; i < order.Count && i < values.Length; i++) dims[order[i]] = values[i];
            return dims;
        }

        // Series that hold q's words in their code or name or their dataset's, and whose value of each filtered dimension is
        // one of the values listed for it.
        static IEnumerable<JObject> Filter(JToken provider, JToken dataset, NameValueCollection query)
        {
            var filter = string.IsNullOrEmpty(query["dimensions"]) ? new JObject() : JObject.Parse(query["dimensions"]);
            foreach (var series in dataset["series"])
            {
                var doc = SeriesDoc(provider, dataset, series, false);
                var dims = (JObject)doc["dimensions"];
                if (!Matches(doc["series_code"] + " " + doc["series_name"] + " " + dataset["code"] + " " + dataset["name"], query["q"] ?? "")) continue;
                if (filter.Properties().All(f => dims[f.Name] != null && f.Value.Values<string>().Contains((string)dims[f.Name])))
                    yield return doc;
            }
        }

        static JObject SeriesDoc(JToken provider, JToken dataset, JToken series, bool observations)
        {
            var dims = Dimensions(dataset, series);
            var labels = dataset["dimensions_values_labels"];
            var name = string.Join(" - ", dims.Properties().Select(p => (string)labels[p.Name]?[(string)p.Value] ?? (string)p.Value));
            var freqCode = (string)(dims["FREQ"] ?? dims["freq"]);
            var doc = new JObject
            {
                ["provider_code"] = provider["code"], ["dataset_code"] = dataset["code"],
                ["series_code"] = series["code"], ["series_name"] = name,
                ["@frequency"] = Frequencies[freqCode], ["dimensions"] = dims
            };
            if (observations)
            {
                var values = (JArray)series["value"];
                doc["period"] = new JArray(Periods((string)series["start"], freqCode, values.Count));
                doc["value"] = values;
            }
            return doc;
        }

        // "2023-07" (M), "2022-Q3" (Q) or "2019" (A), and the periods after it.
        static IEnumerable<string> Periods(string start, string freq, int count)
        {
            int year = int.Parse(start.Substring(0, 4));
            int step = freq == "M" ? int.Parse(start.Substring(5)) - 1 : freq == "Q" ? int.Parse(start.Substring(6)) - 1 : 0;
            int perYear = freq == "M" ? 12 : freq == "Q" ? 4 : 1;
            for (int i = 0; i < count; i++, step++)
            {
                int y = year + step / perYear, n = step % perYear + 1;
                yield return freq == "M" ? y + "-" + n.ToString("00") : freq == "Q" ? y + "-Q" + n : y.ToString();
            }
        }
    }
}
