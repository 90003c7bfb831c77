// Stand-in for the WHO GHO web service: GET gho?format=json (the indicator list),
// gho/{IND}?format=json (the indicator's dimensions with their codes, and its facts) and
// gho/{IND}?format=json&filter=DIM:VAL;DIM:VAL (only the facts that carry every pair, with the
// dimension codes found in them). Answers are computed from data/who/gho.json; an unknown
// indicator gets 404.
using System;
using System.Collections.Generic;
using System.Linq;
using System.Net;
using Newtonsoft.Json.Linq;

namespace DataServices
{
    /// <summary>
    /// Reads the data file on every request and answers either the indicator list or one
    /// indicator's dimensions and facts. Each fact string starts with the indicator and then holds
    /// DIM:VAL words, which are shared by every year=value word in it, and each year=value word
    /// yields one fact. The filter keeps only the facts that hold every pair. Each dimension lists
    /// only the codes those facts use, and years are sorted ordinally. An empty value is shown as
    /// "No data", with no numeric part.
    /// </summary>
    public class WhoHandler : ServiceHandler
    {
        public override string Prefix { get { return "/who/"; } }

        class Fact
        {
            public string Indicator;
            public List<KeyValuePair<string, string>> Dims = new List<KeyValuePair<string, string>>();
            public string Year, Value;
        }

        public override void Handle(HttpListenerContext context, string path)
        {
            var data = JObject.Parse(ReadData("gho.json"));
            var codes = (JObject)data["codes"];
            var parts = path.Trim('/').Split('/');
            if (parts.Length == 1 && parts[0].Equals("gho", StringComparison.OrdinalIgnoreCase))
            {
                var list = new JObject { ["dimension"] = new JArray(Dimension(data, "GHO", ((JObject)codes["GHO"]).Properties().Select(p => p.Name))) };
                Reply(context, 200, "application/json", list.ToString());
                return;
            }
            string indicator = parts.Length == 2 ? parts[1] : null;
            if (indicator == null || codes["GHO"][indicator] == null)
            {
                Reply(context, 404, "text/plain", "No such indicator: " + indicator);
                return;
            }

            var filter = (context.Request.QueryString["filter"] ?? "").Split(new[] { ';' }, StringSplitOptions.RemoveEmptyEntries)
                .Select(f => f.Split(':')).Select(f => new KeyValuePair<string, string>(f[0], f.Length > 1 ? f[1] : "")).ToList();
            var facts = ReadFacts(data).Where(f => f.Indicator == indicator && filter.All(p => f.Dims.Contains(p))).ToList();

            var dims = new JArray(Dimension(data, "GHO", new[] { indicator }));
            foreach (var dim in ((JObject)data["dimensions"]).Properties().Select(p => p.Name).Where(d => d != "GHO" && d != "YEAR"))
            {
                var used = facts.SelectMany(f => f.Dims).Where(p => p.Key == dim).Select(p => p.Value).ToList();
                if (used.Count > 0)
                    dims.Add(Dimension(data, dim, ((JObject)codes[dim]).Properties().Select(p => p.Name).Where(used.Contains)));
            }
            dims.Add(Dimension(data, "YEAR", facts.Select(f => f.Year).Distinct().OrderBy(y => y, StringComparer.Ordinal)));

            var factArray = new JArray(facts.Select(f =>
            {
                var dimList = new JArray(new JObject { ["category"] = "GHO", ["code"] = indicator });
                foreach (var p in f.Dims) dimList.Add(new JObject { ["category"] = p.Key, ["code"] = p.Value });
                dimList.Add(new JObject { ["category"] = "YEAR", ["code"] = f.Year });
                var value = f.Value.Length == 0 ? new JObject { ["display"] = "No data" }
                    : new JObject { ["display"] = f.Value, ["numeric"] = double.Parse(f.Value, System.Globalization.CultureInfo.InvariantCulture) };
                return new JObject { ["Dim"] = dimList, ["value"] = value };
            }));
            Reply(context, 200, "application/json", new JObject { ["dimension"] = dims, ["fact"] = factArray }.ToString());
        }

        static JObject Dimension(JObject data, string label, IEnumerable<string> codeLabels)
        {
            var known = data["codes"][label] as JObject;
            return new JObject
            {
                ["label"] = label,
                ["display"] = data["dimensions"][label],
                ["code"] = new JArray(codeLabels.Select(c =>
                {
                    var code = known == null ? null : known[c] as JObject;
                    var attr = code == null || code["attr"] == null ? new JArray()
                        : new JArray(((JObject)code["attr"]).Properties().Select(a => new JObject { ["category"] = a.Name, ["value"] = a.Value }));
                    return new JObject { ["label"] = c, ["display"] = code == null ? c : (string)code["display"], ["attr"] = attr };
                }))
            };
        }

        static IEnumerable<Fact> ReadFacts(JObject data)
        {
            foreach (string row in data["facts"])
            {
                var words = row.Split(' ');
                var dims = words.Skip(1).Where(w => w.Contains(':')).Select(w => new KeyValuePair<string, string>(w.Split(':')[0], w.Split(':')[1])).ToList();
                foreach (var w in words.Skip(1).Where(w => w.Contains('=')))
                    yield return new Fact { Indicator = words[0], Dims = dims, Year = w.Split('=')[0], Value = w.Split('=')[1] };
            }
        }
    }
}
