// Stand-in for the economic-indicators and markets web API that AllatiaTradingEconomics (003) reads,
// under /te/. Every request needs a known key (data "keys"), sent as the Authorization header
// ("client KEY" or the bare key) or as ?c=KEY; else 401. Indicators: /search/{text}?category=economic
// (every word found in symbol, title, country or category), /search/categories, /country,
// /country/{country}, /country/all/{category}, /country/ticker/{symbol} ([] when unknown), /indicators,
// /historical/ticker/{symbol}, /forecast/ticker/{symbol}. Markets: /markets/currency, /index,
// /commodities, /bond, /markets/search/{text}[?category=type], /markets/symbol/{symbol},
// /markets/historical/{symbol}, /markets/forecasts/symbol/{symbol}. Answers are JSON arrays computed
// from data/te/te.json: an indicator's observations fall on month ends from its start (one month or
// one quarter apart), a market's daily closes on the weekdays from its start; forecasts follow the
// last observation. Unknown series give 404 with the message in the status line.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using System.Net;
using Newtonsoft.Json;
using Newtonsoft.Json.Linq;

namespace DataServices
{
    /// <summary>
    /// Checks a key against the data's key list. The key comes from the Authorization header, with
    /// any "client " prefix removed, or else from the c parameter. The unescaped path segments are
    /// then matched against fixed patterns, where null in Match accepts any one segment, and each
    /// pattern builds its JSON array from the data file, which is read again for each request. An
    /// indicator's observation k falls on the month end k steps after its start month, a step being
    /// 3 months for quarterly series and 1 otherwise: start 2020-01 quarterly gives Jan 31, Apr 30,
    /// Jul 31. A forecast takes the quarter end of the last observation and adds four further
    /// quarter ends: after Apr 30 comes Jun 30, then Sep 30 for q1. A market's closes fall one to a
    /// weekday from its start. Errors carry their message both in the JSON body and in the status
    /// line.
    /// </summary>
    public class TradingEconomicsHandler : ServiceHandler
    {
        public override string Prefix { get { return "/te/"; } }

        const string Iso = "yyyy-MM-dd'T'HH:mm:ss";

        static readonly Dictionary<string, string> MarketLists = new Dictionary<string, string>
        {
            { "currency", "currency" }, { "index", "index" }, { "commodities", "commodity" }, { "bond", "bond" }
        };

        public override void Handle(HttpListenerContext context, string path)
        {
            var data = JObject.Load(new JsonTextReader(new System.IO.StringReader(ReadData("te.json"))) { DateParseHandling = DateParseHandling.None });
            var key = context.Request.Headers["Authorization"] ?? context.Request.QueryString["c"] ?? "";
            if (key.StartsWith("client ", StringComparison.OrdinalIgnoreCase)) key = key.Substring(7).Trim();
            if (!data["keys"].Values<string>().Contains(key))
            {
                Fail(context, 401, "Missing or unknown key");
                return;
            }

            var parts = path.Split(new[] { '/' }, StringSplitOptions.RemoveEmptyEntries).Select(Uri.UnescapeDataString).ToArray();
            var indicators = data["indicators"].Cast<JObject>().ToList();
            var markets = data["markets"].Cast<JObject>().ToList();
            var last = parts.Length > 0 ? parts[parts.Length - 1] : "";
            var query = context.Request.QueryString;
            IEnumerable<JObject> reply = null;
            string unknown = null;
            Func<string, string, bool> same = (a, b) => string.Equals(a, b, StringComparison.OrdinalIgnoreCase);

            if (Match(parts, "search", "categories"))
                reply = new[] { "economic" }.Concat(markets.Select(m => (string)m["Type"]).Distinct())
                    .Select(c => new JObject { ["Categories"] = c });
            else if (Match(parts, "search", null))
                reply = (query["category"] ?? "economic") != "economic" ? new JObject[0] : indicators
                    .Where(i => Found(last, i["HistoricalDataSymbol"], i["Title"], i["Country"], i["Category"]))
                    .Select(i => new JObject { ["Symbol"] = i["HistoricalDataSymbol"], ["HistoricalDataSymbol"] = i["HistoricalDataSymbol"], ["Country"] = i["Country"], ["Category"] = i["Category"], ["Title"] = i["Title"] });
            else if (Match(parts, "country"))
                reply = indicators.Select(i => (string)i["Country"]).Distinct().Select(c => new JObject { ["Country"] = c });
            else if (Match(parts, "indicators"))
                reply = indicators.GroupBy(i => (string)i["Category"]).Select(g => new JObject { ["Category"] = g.Key, ["CategoryGroup"] = g.First()["CategoryGroup"] });
            else if (Match(parts, "country", "ticker", null))
                reply = indicators.Where(i => same((string)i["HistoricalDataSymbol"], last)).Select(Record);
            else if (Match(parts, "country", "all", null))
                reply = indicators.Where(i => same((string)i["Category"], last)).Select(Record);
            else if (Match(parts, "country", null))
                reply = indicators.Where(i => same((string)i["Country"], last)).Select(Record);
            else if (Match(parts, "historical", "ticker", null) || Match(parts, "forecast", "ticker", null))
            {
                var ind = indicators.FirstOrDefault(i => same((string)i["HistoricalDataSymbol"], last));
                if (ind == null) unknown = last;
                else reply = parts[0] == "historical" ? History(ind) : new[] { Forecast(ind) };
            }
            else if (parts.Length == 2 && parts[0] == "markets" && MarketLists.ContainsKey(parts[1]))
                reply = markets.Where(m => (string)m["Type"] == MarketLists[parts[1]]).Select(MarketRow);
            else if (Match(parts, "markets", "search", null))
                reply = markets.Where(m => string.IsNullOrEmpty(query["category"]) || same((string)m["Type"], query["category"]))
                    .Where(m => Found(last, m["Symbol"], m["Name"], m["Country"], m["Ticker"])).Select(MarketRow);
            else if (Match(parts, "markets", "symbol", null) || Match(parts, "markets", "historical", null) || Match(parts, "markets", "forecasts", "symbol", null))
            {
                var mkt = markets.FirstOrDefault(m => same((string)m["Symbol"], last));
                if (mkt == null) unknown = last;
                else if (parts[1] == "symbol") reply = new[] { MarketRow(mkt) };
                else if (parts[1] == "historical") reply = Closes(mkt);
                else reply = new[] { MarketForecast(mkt) };
            }
            else
            {
                Fail(context, 404, "Unknown endpoint: " + path);
                return;
            }

            if (unknown != null)
                Fail(context, 404, "No data for symbol " + unknown);
            else
                Reply(context, 200, "application/json", new JArray(reply).ToString(Formatting.None));
        }

        static void Fail(HttpListenerContext context, int status, string message)
        {
            // The extension reports the status line's text (set after the code, which resets it).
            var bytes = System.Text.Encoding.UTF8.GetBytes(new JObject { ["message"] = message }.ToString(Formatting.None));
            context.Response.StatusCode = status;
            context.Response.StatusDescription = message;
            context.Response.ContentType = "application/json";
            context.Response.OutputStream.Write(bytes, 0, bytes.Length);
        }

        /// <summary>True when the parts are the given words, null standing for any one part.</summary>
        static bool Match(string[] parts, params string[] words)
        {
            return parts.Length == words.Length && words.Select((w, i) => w == null || w == parts[i]).All(b => b);
        }

        static bool Found(string text, params JToken[] fields)
        {
            var hay = string.Join(" ", fields.Select(f => (string)f));
            return text.Split(new[] { ' ' }, StringSplitOptions.RemoveEmptyEntries)
                .All(word => hay.IndexOf(word, StringComparison.OrdinalIgnoreCase) >= 0);
        }

        /// <summary>Observation dates: month ends from the start month, a quarter apart for quarterly series.</summary>
        static List<DateTime> Dates(JObject ind)
        {
            var first = DateTime.ParseExact((string)ind["start"], "yyyy-MM", CultureInfo.InvariantCulture);
            var step = (string)ind["Frequency"] == "Quarterly" ? 3 : 1;
            return ((JArray)ind["values"]).Select((v, k) => first.AddMonths(k * step + 1).AddDays(-1)).ToList();
        }

        static JObject Record(JObject ind)
        {
            var dates = Dates(ind);
            var values = (JArray)ind["values"];
            return new JObject
            {
                ["Country"] = ind["Country"], ["Category"] = ind["Category"], ["Title"] = ind["Title"],
                ["LatestValueDate"] = dates.Last().ToString(Iso), ["LatestValue"] = values.Last(),
                ["Source"] = ind["Source"], ["Unit"] = ind["Unit"], ["CategoryGroup"] = ind["CategoryGroup"],
                ["Adjustment"] = ind["Adjustment"], ["Frequency"] = ind["Frequency"],
                ["HistoricalDataSymbol"] = ind["HistoricalDataSymbol"], ["CreateDate"] = dates.First().ToString(Iso)
            };
        }

        static IEnumerable<JObject> History(JObject ind)
        {
            var values = (JArray)ind["values"];
            return Dates(ind).Select((d, k) => new JObject
            {
                ["Symbol"] = ind["HistoricalDataSymbol"], ["DateTime"] = d.ToString(Iso),
                ["Value"] = values[k].Type == JTokenType.Null ? (JToken)"NA" : values[k],
                ["Frequency"] = ind["Frequency"], ["HistoricalDataSymbol"] = ind["HistoricalDataSymbol"]
            });
        }

        /// <summary>The next four quarter ends after the last observation, and three year ends from its year on.</summary>
        static JObject Forecast(JObject ind)
        {
            var latest = Dates(ind).Last();
            var quarterEnd = new DateTime(latest.Year, (latest.Month - 1) / 3 * 3 + 1, 1).AddMonths(3).AddDays(-1);
            var row = new JObject { ["HistoricalDataSymbol"] = ind["HistoricalDataSymbol"], ["LatestValueDate"] = latest.ToString(Iso) };
            for (var q = 1; q <= 4; q++)
            {
                row["q" + q + "_date"] = quarterEnd.AddDays(1).AddMonths(3 * q).AddDays(-1).ToString(Iso);
                row["q" + q] = ind["quarters"][q - 1];
            }
            row["YearEnd"] = ind["years"][0];
            row["YearEnd2"] = ind["years"][1];
            row["YearEnd3"] = ind["years"][2];
            return row;
        }

        /// <summary>The weekdays from the market's start, one a close.</summary>
        static List<DateTime> Days(JObject mkt)
        {
            var days = new List<DateTime>();
            var d = DateTime.ParseExact((string)mkt["start"], "yyyy-MM-dd", CultureInfo.InvariantCulture);
            while (days.Count < mkt["closes"].Count())
            {
                if (d.DayOfWeek != DayOfWeek.Saturday && d.DayOfWeek != DayOfWeek.Sunday) days.Add(d);
                d = d.AddDays(1);
            }
            return days;
        }

        static JObject MarketRow(JObject mkt)
        {
            return new JObject
            {
                ["Symbol"] = mkt["Symbol"], ["Ticker"] = mkt["Ticker"], ["Name"] = mkt["Name"], ["Country"] = mkt["Country"],
                ["Date"] = Days(mkt).Last().ToString(Iso), ["Last"] = mkt["closes"].Last(), ["Type"] = mkt["Type"],
                ["Group"] = mkt["Group"], ["unit"] = mkt["unit"], ["frequency"] = mkt["frequency"]
            };
        }

        static IEnumerable<JObject> Closes(JObject mkt)
        {
            var closes = (JArray)mkt["closes"];
            return Days(mkt).Select((d, k) => new JObject
            {
                ["Symbol"] = mkt["Symbol"], ["Date"] = d.ToString("dd/MM/yyyy", CultureInfo.InvariantCulture), ["Close"] = closes[k]
            });
        }

        static JObject MarketForecast(JObject mkt)
        {
            var row = new JObject { ["Symbol"] = mkt["Symbol"], ["Date"] = Days(mkt).Last().ToString(Iso) };
            for (var q = 1; q <= 4; q++) row["Forecast" + q] = mkt["forecasts"][q - 1];
            return row;
        }
    }
}
