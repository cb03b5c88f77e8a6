// Stands in for Microsoft Excel's COM automation (CreateObject("Excel.Application")), late bound by
// 001 ReportDiskHist/SytavioExcel/software report and 005's Excel mode. It keeps the cells of each sheet;
// SaveAs writes them to the named file (.csv as CSV, any other name as an HTML table a spreadsheet opens),
// and Visible = True writes them to %TEMP%/Excel-<n>.csv (first free n from 1).
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Net;
using System.Runtime.InteropServices;
using System.Text;

namespace ExcelStandIn
{
    [ComVisible(true), ProgId("Excel.Application")]
    public class Application
    {
        public Workbooks Workbooks { get; } = new Workbooks();
        public bool DisplayAlerts { get; set; } = true;
        bool visible;

        public bool Visible
        {
            get { return visible; }
            set
            {
                visible = value;
                if (!value) return;
                string dir = Environment.GetEnvironmentVariable("TEMP") ?? Path.GetTempPath();
                foreach (Workbook book in Workbooks.Books)
                {
                    int n = 1;
                    while (File.Exists(Path.Combine(dir, "Excel-" + n + ".csv"))) n++;
                    book.SaveAs(Path.Combine(dir, "Excel-" + n + ".csv"));
                }
            }
        }

        public void Quit() { Workbooks.Books.Clear(); }
    }

    public class Workbooks
    {
        internal readonly List<Workbook> Books = new List<Workbook>();
        public Workbook Add() { var b = new Workbook(); Books.Add(b); return b; }
    }

    public class Workbook
    {
        public Sheets Worksheets { get; } = new Sheets();

        public void SaveAs(object Filename)
        {
            string name = Filename.ToString().Replace('\\', Path.DirectorySeparatorChar);
            var cells = Worksheets.Item(1).Values;
            int rows = cells.Count == 0 ? 0 : cells.Keys.Max(k => k.Item1);
            int cols = cells.Count == 0 ? 0 : cells.Keys.Max(k => k.Item2);
            bool csv = name.EndsWith(".csv", StringComparison.OrdinalIgnoreCase);
            var sb = new StringBuilder(csv ? "" : "<html><body><table>\r\n");
            for (int r = 1; r <= rows; r++)
            {
                var row = new List<string>();
                for (int c = 1; c <= cols; c++)
                {
                    object v;
                    string s = cells.TryGetValue(Tuple.Create(r, c), out v) ? Convert.ToString(v, CultureInfo.CurrentCulture) : "";
                    row.Add(csv ? (s.IndexOfAny(new[] { ',', '"', '\r', '\n' }) >= 0 ? "\"" + s.Replace("\"", "\"\"") + "\"" : s)
                                : "<td>" + WebUtility.HtmlEncode(s) + "</td>");
                }
                sb.Append(csv ? string.Join(",", row) + "\r\n" : "<tr>" + string.Concat(row) + "</tr>\r\n");
            }
            if (!csv) sb.Append("</table></body></html>\r\n");
            File.WriteAllText(name, sb.ToString());
        }
    }

    public class Sheets
    {
        readonly List<Worksheet> sheets = new List<Worksheet> { new Worksheet() };
        public Worksheet Item(object Index) { return sheets[Convert.ToInt32(Index) - 1]; }
    }

    public class Worksheet
    {
        internal readonly Dictionary<Tuple<int, int>, object> Values = new Dictionary<Tuple<int, int>, object>();
        public Range Cells(object RowIndex, object ColumnIndex) { return new Range(this, Convert.ToInt32(RowIndex), Convert.ToInt32(ColumnIndex)); }
        public Range Columns { get { return new Range(this, 0, 0); } }
    }

    public class Range
    {
        readonly Worksheet sheet;
        readonly Tuple<int, int> at;
        internal Range(Worksheet sheet, int row, int column) { this.sheet = sheet; at = Tuple.Create(row, column); }

        public object Value
        {
            get { object v; return sheet.Values.TryGetValue(at, out v) ? v : null; }
            // A leading apostrophe marks text in Excel and is not part of the value.
            set { var s = value as string; sheet.Values[at] = s != null && s.StartsWith("'") ? s.Substring(1) : value; }
        }

        public object AutoFit() { return true; }
    }
}
