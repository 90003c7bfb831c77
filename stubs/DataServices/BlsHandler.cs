// Stand-in for the BLS public data API (v2 timeseries): POST publicAPI/v2/timeseries/data/ with
// seriesid[], registrationkey, catalog, startyear, endyear. Answers are computed from
// data/bls/series.json: each series has a catalog, a frequency, a first period and its values.
using System;
using System.Collections.Generic;
using System.Linq;
using System.Net;
using Newtonsoft.Json.Linq;

namespace DataServices
{
    /// <summary>
    /// Handle checks the path and verb, then the key, then the end year, and cuts the span to the
    /// twenty years ending at endyear. It then expands each requested series with Observations,
    /// newest first. The first unknown series fails the whole request.
    /// </summary>
    public class BlsHandler : ServiceHandler
    {
        public override string Prefix { get { return "/bls/"; } }

        public override void Handle(HttpListenerContext context, string path)
        {
            if (!path.Trim('/').Equals("publicAPI/v2/timeseries/data", StringComparison.OrdinalIgnoreCase) || context.Request.HttpMethod != "POST")
            {
                Reply(context, 404, "text/plain", "Not found");
                return;
            }
            var request = JObject.Parse(ReadBody(context));
            var data = JObject.Parse(ReadData("series.json"));
            var key = (string)request["registrationkey"];
            if (!data["registrationkeys"].Values<string>().Contains(key))
            {
                Answer(context, "REQUEST_NOT_PROCESSED", new[] { "The key:" + key + " provided by the User is invalid." }, null);
                return;
            }
            int endYear = (int)request["endyear"], startYear = (int)request["startyear"];
            if (endYear > DateTime.Now.Year)
            {
                Answer(context, "REQUEST_FAILED_INVALID_PARAMETERS", new[] { "endyear is invalid." }, null);
                return;
            }
            var messages = new List<string>();
            if (endYear - startYear + 1 > 20)
            {
                startYear = endYear - 19;
                messages.Add("Year range has been reduced to the system-allowed limit of 20 years.");
            }
            var results = new JArray();
            foreach (var id in request["seriesid"].Values<string>())
            {
                var series = data["series"][id];
                if (series == null)
                {
                    Answer(context, "REQUEST_FAILED", new[] { "Series does not exist for Series " + id }, null);
                    return;
                }
                var item = new JObject { ["seriesID"] = id };
                if ((bool?)request["catalog"] == true) item["catalog"] = series["catalog"];
                item["data"] = new JArray(Observations(series).Where(o => o.Item1 >= startYear && o.Item1 <= endYear).Reverse()
                    .Select(o => new JObject { ["year"] = o.Item1.ToString(), ["period"] = o.Item2, ["value"] = o.Item3 }));
                results.Add(item);
            }
            Answer(context, "REQUEST_SUCCEEDED", messages, new JObject { ["series"] = results });
        }

        /// <summary>(year, period, value) from the first period on, oldest first.</summary>
        static IEnumerable<Tuple<int, string, string>> Observations(JToken series)
        {
            var freq = (string)series["freq"];
            var first = (string)series["first"];
            int year = int.Parse(first.Substring(0, 4));
            int n = first.Length > 4 ? int.Parse(first.Substring(5)) : 1;
            int perYear = freq == "M" ? 12 : freq == "Q" ? 4 : freq == "S" ? 2 : 1;
            foreach (var value in ((string)series["values"]).Split(new[] { ' ' }, StringSplitOptions.RemoveEmptyEntries))
            {
                yield return Tuple.Create(year, freq + n.ToString("00"), value);
                if (++n > perYear) { n = 1; year++; }
            }
        }

        static void Answer(HttpListenerContext context, string status, IEnumerable<string> messages, JObject results)
        {
            // responseTime is a fixed 5 here, whereas BLS reports the time the request took.
            var reply = new JObject { ["status"] = status, ["responseTime"] = 5, ["message"] = new JArray(messages) };
            if (results != null) reply["Results"] = results;
            Reply(context, 200, "application/json", reply.ToString());
        }
    }
}
