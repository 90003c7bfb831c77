// Stand-in for the BEA data API: GET ?UserID=K&method=M&...&resultformat=json, answered under
// BEAAPI.Request (the request's parameters echoed, names upper-cased) and BEAAPI.Results. Method and
// parameter names match without case. Answers are computed from data/bea/bea.json: the known
// UserIDs and, per dataset, its parameters, value lists and series (fields plus observations per
// frequency). Errors come back as Results.Error with the service's codes.
using System;
using System.Collections.Generic;
using System.Linq;
using System.Net;
using Newtonsoft.Json.Linq;

namespace DataServices
{
    /// <summary>
    /// Handle parses the query string itself so that the echoed Request keeps every pair in its
    /// order, repeats included, while Answer looks names up without case and the last repeat of a
    /// name wins. Answer checks the UserID, then the method, then the dataset, before it
    /// dispatches. GetData and the filtered value lists both run over Rows, which turns each series
    /// into one row per frequency and observation. Match and Field decide which rows a parameter
    /// value keeps. The data file is read and parsed again on every request.
    /// </summary>
    public class BeaHandler : ServiceHandler
    {
        public override string Prefix { get { return "/bea/"; } }

        class Row
        {
            public JObject Series;
            public string Freq, Period, Value;
        }

        public override void Handle(HttpListenerContext context, string path)
        {
            var pairs = new List<KeyValuePair<string, string>>();
            foreach (var part in context.Request.Url.Query.TrimStart('?').Split('&'))
            {
                if (part.Length == 0) continue;
                int i = part.IndexOf('=');
                pairs.Add(new KeyValuePair<string, string>(Uri.UnescapeDataString(i < 0 ? part : part.Substring(0, i)),
                    i < 0 ? "" : Uri.UnescapeDataString(part.Substring(i + 1).Replace('+', ' '))));
            }
            var query = new Dictionary<string, string>(StringComparer.OrdinalIgnoreCase);
            foreach (var p in pairs) query[p.Key] = p.Value;

            var echo = new JObject
            {
                ["RequestParam"] = new JArray(pairs.Select(p => new JObject { ["ParameterName"] = p.Key.ToUpperInvariant(), ["ParameterValue"] = p.Value }))
            };
            // ResultFormat is echoed but otherwise ignored, so the answer is always JSON, whereas
            // the BEA API also answers in XML when asked.
            var reply = new JObject { ["BEAAPI"] = new JObject { ["Request"] = echo, ["Results"] = Answer(query, JObject.Parse(ReadData("bea.json"))) } };
            Reply(context, 200, "application/json", reply.ToString());
        }

        static string Get(Dictionary<string, string> query, string name)
        {
            string value;
            return query.TryGetValue(name, out value) ? value : "";
        }

        static JObject Answer(Dictionary<string, string> query, JObject data)
        {
            if (!data["UserIDs"].Values<string>().Contains(Get(query, "UserID")))
                return Error("3", "The BEA API UserID provided in the request does not exist.");
            var method = Get(query, "method").ToUpperInvariant();
            if (method == "GETDATASETLIST")
                return new JObject
                {
                    ["Dataset"] = new JArray(data["Datasets"].Select(d => new JObject { ["DatasetName"] = d["DatasetName"], ["DatasetDescription"] = d["DatasetDescription"] }))
                };
            if (!new[] { "GETPARAMETERLIST", "GETPARAMETERVALUES", "GETPARAMETERVALUESFILTERED", "GETDATA" }.Contains(method))
                return Error("2", "Invalid method requested: " + Get(query, "method"));
            var ds = data["Datasets"].FirstOrDefault(d => Same((string)d["DatasetName"], Get(query, "DatasetName")));
            if (ds == null)
                return Error("1", "Invalid dataset name requested: " + Get(query, "DatasetName"));

            switch (method)
            {
                case "GETPARAMETERLIST":
                    return new JObject { ["Parameter"] = ds["Parameters"] };
                case "GETPARAMETERVALUES":
                    {
                        var param = Param(ds, Get(query, "ParameterName"));
                        if (param == null) return Error("41", "Invalid parameter name requested: " + Get(query, "ParameterName"));
                        return Values(ds, param, null);
                    }
                case "GETPARAMETERVALUESFILTERED":
                    {
                        var target = Param(ds, Get(query, "TargetParameter"));
                        if (target == null) return Error("41", "Invalid target parameter requested: " + Get(query, "TargetParameter"));
                        var filters = ds["Parameters"].Where(p => p != target && Get(query, (string)p["ParameterName"]).Length > 0).ToList();
                        if (filters.Count == 0) return Error("42", "No filter parameters were provided for " + target["ParameterName"] + ".");
                        return Values(ds, target, Rows(ds).Where(r => filters.All(p => Match(r, p, Get(query, (string)p["ParameterName"])))));
                    }
                default:
                    return GetData(ds, query);
            }
        }

        static JObject GetData(JToken ds, Dictionary<string, string> query)
        {
            var chosen = new List<KeyValuePair<JToken, string>>();
            foreach (var param in ds["Parameters"])
            {
                var name = (string)param["ParameterName"];
                var value = Get(query, name);
                if (value.Length == 0) value = (string)param["ParameterDefaultValue"] ?? "";
                if (value.Length == 0)
                {
                    if ((string)param["ParameterIsRequiredFlag"] == "1")
                        return Error("40", "The dataset requested requires parameter " + name + ".");
                    continue;
                }
                var list = ds["Values"][name] as JObject;
                var bad = value.Split(',').FirstOrDefault(v => !IsAll(param, v) && list != null && list.Property(v.Trim(), StringComparison.OrdinalIgnoreCase) == null);
                if (bad != null) return Error("101", "Invalid value for parameter " + name + ": " + bad);
                chosen.Add(new KeyValuePair<JToken, string>(param, value));
            }
            var rows = Rows(ds).Where(r => chosen.All(c => Match(r, c.Key, c.Value))).ToList();
            if (rows.Count == 0) return Error("204", "No data exist for the selected criteria.");

            var fields = ds["Series"].SelectMany(s => ((JObject)s).Properties().Where(p => p.Value.Type == JTokenType.String).Select(p => p.Name)).Distinct().ToList();
            var dimensions = new JArray(fields.Select(f => Dimension(f, "string", "0")));
            dimensions.Add(Dimension("TimePeriod", "string", "0"));
            dimensions.Add(Dimension("DataValue", "numeric", "1"));
            return new JObject
            {
                ["Statistic"] = ds["DatasetDescription"],
                ["Dimensions"] = dimensions,
                ["Data"] = new JArray(rows.Select(r =>
                {
                    var row = new JObject(r.Series.Properties().Where(p => p.Value.Type == JTokenType.String).Select(p => new JProperty(p.Name, p.Value)));
                    row["TimePeriod"] = r.Period;
                    row["DataValue"] = r.Value;
                    return row;
                }))
            };
        }

        static JObject Dimension(string name, string type, string isValue)
        {
            return new JObject { ["Name"] = name, ["DataType"] = type, ["IsValue"] = isValue };
        }

        /// <summary>The codes (and their descriptions) of a parameter's values, limited to those in rows when rows are given.</summary>
        static JObject Values(JToken ds, JToken param, IEnumerable<Row> rows)
        {
            var name = (string)param["ParameterName"];
            var list = ds["Values"][name] as JObject;
            var present = (rows ?? Rows(ds)).Select(r => Field(r, name)).Where(v => v != null).Distinct().OrderBy(v => v, StringComparer.Ordinal).ToList();
            var values = list == null
                ? present.Select(v => new JObject { ["Key"] = v, ["Desc"] = v })
                : list.Properties().Where(p => rows == null || present.Contains(p.Name, StringComparer.OrdinalIgnoreCase))
                      .Select(p => new JObject { ["Key"] = p.Name, ["Desc"] = p.Value });
            var array = new JArray(values);
            if (array.Count == 0) return Error("204", "No values of " + name + " match the filters.");
            return new JObject { ["ParamValue"] = array };
        }

        static IEnumerable<Row> Rows(JToken ds)
        {
            foreach (JObject series in ds["Series"])
                foreach (var freq in series.Properties().Where(p => p.Value.Type == JTokenType.Object))
                    foreach (var obs in ((JObject)freq.Value).Properties().OrderBy(p => p.Name, StringComparer.Ordinal))
                        yield return new Row { Series = series, Freq = freq.Name, Period = obs.Name, Value = (string)obs.Value };
        }

        /// <summary>Year and Frequency are read from the observation; other parameters from the series' field of that name.</summary>
        static string Field(Row row, string name)
        {
            if (Same(name, "Year")) return row.Period.Substring(0, 4);
            if (Same(name, "Frequency")) return row.Freq;
            return (string)row.Series.GetValue(name, StringComparison.OrdinalIgnoreCase);
        }

        /// <summary>A comma list of values; ALL (or the parameter's AllValue) takes all, and a parameter the rows lack does not filter.</summary>
        static bool Match(Row row, JToken param, string value)
        {
            var wanted = value.Split(',').Select(v => v.Trim()).ToList();
            if (wanted.Any(v => IsAll(param, v))) return true;
            var actual = Field(row, (string)param["ParameterName"]);
            return actual == null || wanted.Contains(actual, StringComparer.OrdinalIgnoreCase);
        }

        static bool IsAll(JToken param, string value)
        {
            return Same(value.Trim(), "ALL") || Same(value.Trim(), (string)param["AllValue"]);
        }

        static JToken Param(JToken ds, string name)
        {
            return ds["Parameters"].FirstOrDefault(p => Same((string)p["ParameterName"], name));
        }

        static bool Same(string a, string b)
        {
            return string.Equals(a, b, StringComparison.OrdinalIgnoreCase);
        }

        static JObject Error(string code, string description)
        {
            return new JObject
            {
                ["Error"] = new JObject
                {
                    ["APIErrorCode"] = code,
                    ["APIErrorDescription"] = description,
                    ["ErrorDetail"] = new JObject { ["Description"] = description }
                }
            };
        }
    }
}
