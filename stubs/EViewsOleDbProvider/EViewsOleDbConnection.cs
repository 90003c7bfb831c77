// Stand-in for the statistics host's OLE DB provider ("EViewsOleDbProvider") and the OLE DB client calls made to it.
// Mono has no working OLE DB, and the host program is not rebuilt. This reads a workfile stand-in: a plain text file
// where a line "name<TAB>type<TAB>freq<TAB>start<TAB>end<TAB>description" starts an object, each following line
// "<TAB>period<TAB>value" is one of its observations, and lines starting with '#' are comments.
// It answers the two commands the add-in sends: the listing query
//   <meta> select <columns> where <field> matches "<pattern>" [and ...] order by name
// and an object name, which gives the object's observations (columns "obs" and the name). Every column is text.
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.Common;
using System.IO;
using System.Linq;
using System.Text.RegularExpressions;

namespace EViewsOleDb
{
    public class EViewsOleDbConnection
    {
        static readonly string[] Fields = { "name", "type", "freq", "start", "end", "description" };
        readonly string path;
        List<string[]> objects;
        Dictionary<string, List<string[]>> observations;

        public EViewsOleDbConnection(string connectionString)
        {
            // "Provider=EViewsOleDbProvider;Path="C:\d\a.wf1"": the Path key names the workfile.
            foreach (var part in connectionString.Split(';'))
            {
                int eq = part.IndexOf('=');
                if (eq > 0 && part.Substring(0, eq).Trim().Equals("path", StringComparison.OrdinalIgnoreCase))
                    path = part.Substring(eq + 1).Trim().Trim('"');
            }
            if (path == null) throw new ArgumentException("The connection string names no Path.");
        }

        public void Open()
        {
            objects = new List<string[]>();
            observations = new Dictionary<string, List<string[]>>(StringComparer.OrdinalIgnoreCase);
            List<string[]> obs = null;
            foreach (var line in File.ReadAllLines(path))
            {
                if (line.Trim() == "" || line.StartsWith("#")) continue;
                var cols = line.Split('\t');
                if (line.StartsWith("\t"))
                {
                    if (obs == null) throw new InvalidDataException(path + ": observation before any object");
                    obs.Add(new[] { cols[1], cols.Length > 2 ? cols[2] : "" });
                }
                else
                {
                    var o = Fields.Select((f, i) => i < cols.Length && cols[i] != "" ? cols[i] : ".").ToArray();
                    objects.Add(o);
                    observations[o[0]] = obs = new List<string[]>();
                }
            }
        }

        public void Close() { objects = null; observations = null; }

        public DbDataReader ExecuteReader(string commandText) => Execute(commandText).CreateDataReader();

        public DataTable Execute(string commandText)
        {
            if (objects == null) Open();
            var text = commandText.Trim();
            if (text.StartsWith("<meta>", StringComparison.OrdinalIgnoreCase)) return List(text.Substring(6).Trim());

            List<string[]> obs;
            if (!observations.TryGetValue(text, out obs)) throw new ArgumentException("Object " + text + " not found in " + path + ".");
            var table = new DataTable();
            table.Columns.Add("obs");
            table.Columns.Add(objects.First(o => o[0].Equals(text, StringComparison.OrdinalIgnoreCase))[0]);
            foreach (var ob in obs) table.Rows.Add(ob);
            return table;
        }

        DataTable List(string query)
        {
            var m = Regex.Match(query, @"^select\s+(?<cols>.+?)(\s+where\s+(?<where>.+?))?(\s+order\s+by\s+(?<order>\w+))?$",
                RegexOptions.IgnoreCase | RegexOptions.Singleline);
            if (!m.Success) throw new ArgumentException("Syntax error in query: " + query);
            var cols = m.Groups["cols"].Value.Split(',').Select(c => Column(c.Trim())).ToArray();

            IEnumerable<string[]> rows = objects;
            if (m.Groups["where"].Success)
            {
                foreach (Match c in Regex.Matches(m.Groups["where"].Value, @"\G\s*(and\s+)?(?<f>\w+)\s+matches\s+""(?<p>(""""|[^""])*)""\s*", RegexOptions.IgnoreCase))
                {
                    int f = Column(c.Groups["f"].Value);
                    var re = new Regex("^" + Regex.Escape(c.Groups["p"].Value.Replace("\"\"", "\"")).Replace(@"\*", ".*").Replace(@"\?", ".") + "$",
                        RegexOptions.IgnoreCase | RegexOptions.Singleline);
                    rows = rows.Where(o => re.IsMatch(o[f])).ToList();
                }
                var parsed = Regex.Match(m.Groups["where"].Value, @"^(\s*(and\s+)?\w+\s+matches\s+""(""""|[^""])*""\s*)*$", RegexOptions.IgnoreCase);
                if (!parsed.Success) throw new ArgumentException("Syntax error in condition: " + m.Groups["where"].Value);
            }
            if (m.Groups["order"].Success)
            {
                int f = Column(m.Groups["order"].Value);
                rows = rows.OrderBy(o => o[f], StringComparer.OrdinalIgnoreCase);
            }

            var table = new DataTable();
            foreach (var c in cols) table.Columns.Add(Fields[c]);
            foreach (var o in rows) table.Rows.Add(cols.Select(c => (object)o[c]).ToArray());
            return table;
        }

        static int Column(string name)
        {
            int i = Array.IndexOf(Fields, name.ToLowerInvariant());
            if (i < 0) throw new ArgumentException("Unknown column " + name + ".");
            return i;
        }
    }
}
