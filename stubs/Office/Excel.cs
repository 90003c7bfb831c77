// Stand-in for the Excel object model (the Excel primary interop assembly), which no package serves.
// It holds a workbook in memory with only the members the add-in calls. QueryTable.Refresh asks the OLE DB
// stand-in (stubs/EViewsOleDbProvider) for the command's rows and writes them, header first, into the sheet.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using EViewsOleDb;

namespace Microsoft.Office.Interop.Excel
{
    public enum XlMousePointer { xlDefault = -4143, xlWait = 2 }
    public enum XlListObjectSourceType { xlSrcRange = 1, xlSrcExternal = 0, xlSrcQuery = 3 }
    public enum XlCmdType { xlCmdSql = 2, xlCmdTable = 3 }
    public enum XlReferenceStyle { xlA1 = 1, xlR1C1 = -4150 }

    public class Application
    {
        Workbook workbook;
        /// <summary>
        /// A fixed, settable string in this stub; Excel's Version is read-only and reports the
        /// running Excel's version.
        /// </summary>
        public string Version { get; set; } = "14.0";
        public XlMousePointer Cursor { get; set; } = XlMousePointer.xlDefault;
        public object Selection { get; set; }
        public Workbook ActiveWorkbook { get { return workbook; } set { workbook = value; if (value != null) value.Application = this; } }
        public object ActiveSheet => workbook?.ActiveSheet;
        public Range ActiveCell
        {
            get
            {
                var sel = Selection as Range;
                // Here the active cell is the selection's first cell when the selection is on the
                // active sheet, otherwise A1; Excel keeps its own active cell, which can be
                // anywhere in the selection.
                if (sel != null && sel.Worksheet == ActiveSheet) return new Range(sel.Worksheet, sel.Row, sel.Column, sel.Row, sel.Column);
                return ((Worksheet)ActiveSheet).Range("A1");
            }
        }
    }

    /// <summary>A 1-based collection, as the object model's collections are.</summary>
    public class Items<T> : IEnumerable
    {
        internal readonly List<T> list = new List<T>();
        public int Count => list.Count;
        public T this[int index] => list[index - 1];
        public IEnumerator GetEnumerator() => list.ToList().GetEnumerator();
    }

    public class Workbook
    {
        public Workbook(params string[] sheetNames)
        {
            foreach (var n in sheetNames) Worksheets.list.Add(new Worksheet(this, n));
            ActiveSheet = Worksheets.list.FirstOrDefault();
        }
        public Application Application { get; internal set; }
        public Sheets Worksheets { get; } = new Sheets();
        public Sheets Sheets => Worksheets;
        public object ActiveSheet { get; internal set; }
        public Connections Connections { get; } = new Connections();
    }

    public class Sheets : IEnumerable
    {
        internal readonly List<Worksheet> list = new List<Worksheet>();
        public int Count => list.Count;
        /// <summary>
        /// A missing name gives ArgumentException and an out-of-range number gives the list's
        /// ArgumentOutOfRangeException in this stub; Excel raises a COMException for both.
        /// </summary>
        public object this[object index] => index is string
            ? list.FirstOrDefault(s => s.Name.Equals((string)index, StringComparison.OrdinalIgnoreCase)) ?? throw new ArgumentException("Subscript out of range: " + index)
            : list[Convert.ToInt32(index) - 1];
        public IEnumerator GetEnumerator() => list.ToList().GetEnumerator();
    }

    public class Worksheet
    {
        internal readonly Dictionary<Tuple<int, int>, object> cells = new Dictionary<Tuple<int, int>, object>();
        internal Worksheet(Workbook parent, string name) { Parent = parent; Name = name; }
        public string Name { get; set; }
        public Workbook Parent { get; }
        public QueryTables QueryTables { get; } = new QueryTables();
        public ListObjects ListObjects => listObjects ?? (listObjects = new ListObjects(this));
        ListObjects listObjects;
        public void Activate() => Parent.ActiveSheet = this;

        /// <summary>
        /// Only an A1 address string, with optional $ signs and one colon, is read here; Excel's
        /// Range also takes a second cell argument and defined names.
        /// </summary>
        public Range Range(object Cell1)
        {
            var parts = ((string)Cell1).Replace("$", "").Split(':');
            var a = Cell(parts[0]);
            var b = parts.Length > 1 ? Cell(parts[1]) : a;
            return new Range(this, a.Item1, a.Item2, b.Item1, b.Item2);
        }

        /// <summary>The block from A1 to the last filled cell; A1 alone on an empty sheet.</summary>
        public Range UsedRange => new Range(this, 1, 1, Math.Max(1, cells.Keys.Select(k => k.Item1).DefaultIfEmpty().Max()),
            Math.Max(1, cells.Keys.Select(k => k.Item2).DefaultIfEmpty().Max()));

        static Tuple<int, int> Cell(string a1)
        {
            int i = 0, col = 0;
            while (i < a1.Length && char.IsLetter(a1[i])) col = col * 26 + char.ToUpperInvariant(a1[i++]) - 'A' + 1;
            int row;
            if (col == 0 || !int.TryParse(a1.Substring(i), out row)) throw new ArgumentException("Bad cell address: " + a1);
            return Tuple.Create(row, col);
        }
    }

    public class Range
    {
        internal Range(Worksheet sheet, int row1, int col1, int row2, int col2) { Worksheet = sheet; Row = row1; Column = col1; LastRow = row2; LastColumn = col2; }
        bool byColumns;
        public Worksheet Worksheet { get; }
        public object Parent => Worksheet;
        public int Row { get; }
        public int Column { get; }
        internal int LastRow { get; }
        internal int LastColumn { get; }
        public int Count => byColumns ? LastColumn - Column + 1 : (LastRow - Row + 1) * (LastColumn - Column + 1);
        public Range Columns => new Range(Worksheet, Row, Column, LastRow, LastColumn) { byColumns = true };
        /// <summary>
        /// Nothing keeps the shifted range on the sheet in this stub; Excel raises an error when a
        /// row or column would fall below 1.
        /// </summary>
        public Range Offset(int RowOffset = 0, int ColumnOffset = 0) => new Range(Worksheet, Row + RowOffset, Column + ColumnOffset, LastRow + RowOffset, LastColumn + ColumnOffset);

        /// <summary>
        /// All three arguments are ignored, so the result is always absolute A1 style, such as
        /// $B$3:$D$10; Excel returns relative or R1C1 addresses when asked.
        /// </summary>
        public string Address(object RowAbsolute = null, object ColumnAbsolute = null, XlReferenceStyle ReferenceStyle = XlReferenceStyle.xlA1)
        {
            var first = "$" + ColumnName(Column) + "$" + Row;
            return Row == LastRow && Column == LastColumn ? first : first + ":$" + ColumnName(LastColumn) + "$" + LastRow;
        }

        /// <summary>One cell's value, or an array [row, column] counted from 0 for a block.</summary>
        public object Value2
        {
            // Excel's array for a block starts at index 1 in both dimensions, and its Value2 can
            // be set; neither holds in this stub.
            get
            {
                if (Count == 1 && !byColumns) return Get(Row, Column);
                var values = new object[LastRow - Row + 1, LastColumn - Column + 1];
                for (int r = Row; r <= LastRow; r++)
                    for (int c = Column; c <= LastColumn; c++) values[r - Row, c - Column] = Get(r, c);
                return values;
            }
        }

        object Get(int r, int c) { object v; return Worksheet.cells.TryGetValue(Tuple.Create(r, c), out v) ? v : null; }
        internal void Set(int r, int c, object v) => Worksheet.cells[Tuple.Create(r, c)] = v;

        public void Clear()
        {
            foreach (var k in Worksheet.cells.Keys.Where(k => k.Item1 >= Row && k.Item1 <= LastRow && k.Item2 >= Column && k.Item2 <= LastColumn).ToList())
                Worksheet.cells.Remove(k);
        }

        /// <summary>
        /// Nothing checks that the sheet is active; Excel raises an error when a range on an
        /// inactive sheet is selected.
        /// </summary>
        public void Select()
        {
            var app = Worksheet.Parent.Application;
            if (app != null) app.Selection = this;
        }

        /// <summary>Scrolls the range into view; there is no window to scroll.</summary>
        public void Show() { }

        static string ColumnName(int col)
        {
            var s = "";
            for (; col > 0; col = (col - 1) / 26) s = (char)('A' + (col - 1) % 26) + s;
            return s;
        }
    }

    public class QueryTables : Items<QueryTable> { }

    public class QueryTable
    {
        readonly Worksheet sheet;
        Range destination;
        internal QueryTable(Worksheet sheet, Range destination) { this.sheet = sheet; this.destination = ResultRange = destination; }
        public string Connection { get; set; }
        public string CommandText { get; set; }
        public XlCmdType CommandType { get; set; }
        public bool RefreshOnFileOpen { get; set; }
        public bool AdjustColumnWidth { get; set; }
        public bool FillAdjacentFormulas { get; set; }
        public bool SavePassword { get; set; }
        public bool SaveData { get; set; }
        public Range ResultRange { get; private set; }
        public ListObject ListObject { get; internal set; }

        /// <summary>Runs the command through the OLE DB stand-in and writes the rows, with a header, from the destination.</summary>
        public bool Refresh(object BackgroundQuery = null)
        {
            // BackgroundQuery is ignored, so the query always finishes before Refresh returns;
            // Excel can run it in the background.
            var cs = Connection.StartsWith("OLEDB;", StringComparison.OrdinalIgnoreCase) ? Connection.Substring(6) : Connection;
            if (cs.IndexOf("Provider=EViewsOleDbProvider", StringComparison.OrdinalIgnoreCase) < 0)
                throw new InvalidOperationException("The OLE DB provider named in the connection is not registered.");
            var conn = new EViewsOleDbConnection(cs);
            conn.Open();
            DataTable table;
            try { table = conn.Execute(CommandText); } finally { conn.Close(); }

            ResultRange?.Clear();
            int r0 = destination.Row, c0 = destination.Column;
            for (int c = 0; c < table.Columns.Count; c++) destination.Set(r0, c0 + c, table.Columns[c].ColumnName);
            for (int r = 0; r < table.Rows.Count; r++)
                for (int c = 0; c < table.Columns.Count; c++) destination.Set(r0 + 1 + r, c0 + c, table.Rows[r][c]);
            ResultRange = new Range(sheet, r0, c0, r0 + table.Rows.Count, c0 + table.Columns.Count - 1);
            return true;
        }

        public void Delete()
        {
            sheet.QueryTables.list.Remove(this);
            if (ListObject != null) sheet.ListObjects.list.Remove(ListObject);
            sheet.Parent.Connections.list.RemoveAll(c => c.queryTable == this);
        }
    }

    public class ListObjects : Items<ListObject>
    {
        readonly Worksheet sheet;
        int made;
        internal ListObjects(Worksheet sheet) { this.sheet = sheet; }

        /// <summary>Only external (query) sources; the table's query and its workbook connection are made here.
        /// The new table starts at the destination's first cell; a cell inside another table is refused, as Excel does.</summary>
        public ListObject AddEx(XlListObjectSourceType SourceType = XlListObjectSourceType.xlSrcRange, object Source = null, object Destination = null)
        {
            if (SourceType != XlListObjectSourceType.xlSrcExternal) throw new NotSupportedException("Only external sources are supported here.");
            var dest = (Range)Destination;
            var at = dest.Worksheet.Range(dest.Address().Split(':')[0]);
            if (list.Select(o => o.QueryTable.ResultRange).Any(r => r.Row <= at.Row && at.Row <= r.LastRow && r.Column <= at.Column && at.Column <= r.LastColumn))
                throw new System.Runtime.InteropServices.COMException("A table cannot be placed over another table; pick a cell outside the existing tables.", unchecked((int)0x800A03EC));
            // The counter belongs to one sheet, so two sheets can both hold a Table_1; Excel keeps
            // table names unique across the workbook.
            var lo = new ListObject(sheet) { DisplayName = "Table_" + ++made };
            lo.QueryTable = new QueryTable(sheet, at) { Connection = (string)Source, ListObject = lo };
            list.Add(lo);
            sheet.Parent.Connections.list.Add(new WorkbookConnection(sheet.Parent, lo.QueryTable));
            return lo;
        }
    }

    public class ListObject
    {
        readonly Worksheet sheet;
        internal ListObject(Worksheet sheet) { this.sheet = sheet; }
        public QueryTable QueryTable { get; internal set; }
        /// <summary>Every table here comes from AddEx with its query, as Excel reports such a table.</summary>
        public XlListObjectSourceType SourceType => XlListObjectSourceType.xlSrcQuery;
        public string DisplayName { get; set; }

        /// <summary>Deletes the table and clears its cells.</summary>
        public void Delete()
        {
            QueryTable?.ResultRange?.Clear();
            sheet.ListObjects.list.Remove(this);
            sheet.Parent.Connections.list.RemoveAll(c => c.queryTable == QueryTable);
        }
    }

    public class Connections : Items<WorkbookConnection> { }

    public class WorkbookConnection
    {
        readonly Workbook workbook;
        internal readonly QueryTable queryTable;
        internal WorkbookConnection(Workbook workbook, QueryTable queryTable) { this.workbook = workbook; this.queryTable = queryTable; }

        /// <summary>The ranges that show this connection's data: its query's result, once filled.</summary>
        public Ranges Ranges
        {
            get
            {
                var r = new Ranges();
                if (queryTable.ResultRange != null) r.list.Add(queryTable.ResultRange);
                return r;
            }
        }

        /// <summary>Removes the connection; its table turns into a plain range and the cells stay.</summary>
        public void Delete()
        {
            workbook.Connections.list.Remove(this);
            var lo = queryTable.ListObject;
            if (lo != null) queryTable.ResultRange.Worksheet.ListObjects.list.Remove(lo);
        }
    }

    public class Ranges : Items<Range> { }
}
