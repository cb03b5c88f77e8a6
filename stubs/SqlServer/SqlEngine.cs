// Stands in for the SQL Server database engine: runs the T-SQL that the AssetDB parts send on SQLite
// (Microsoft.Data.Sqlite), one file per database, rewriting only what SQLite does not take.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Text;
using System.Text.RegularExpressions;
using Microsoft.Data.Sqlite;
using SQLitePCL;

namespace SqlServerStandIn
{
    enum ColType { Int, BigInt, SmallInt, TinyInt, Bit, DateTime, Float, NVarChar, VarBinary }

    class Column { public string Name; public ColType Type; }

    /// <summary>One outcome of a statement: a result set, a row count, or an error.</summary>
    class Result
    {
        public List<Column> Columns;      // set for a result set
        public List<object[]> Rows;
        public long Count = -1;           // rows affected, or rows returned
        public bool IsSelect;
        public int ErrorNumber; public byte ErrorClass; public string ErrorText;   // ErrorNumber <> 0 for an error
        public static Result Error(int number, byte cls, string text) => new Result { ErrorNumber = number, ErrorClass = cls, ErrorText = text };
    }

    class SqlEngine
    {
        const RegexOptions I = RegexOptions.IgnoreCase | RegexOptions.Singleline;
        readonly string dataFolder;
        readonly Dictionary<string, SqliteConnection> open = new Dictionary<string, SqliteConnection>(StringComparer.OrdinalIgnoreCase);
        static readonly object gate = new object();   // one statement at a time: readers never hold SQLite locks

        public SqlEngine(string folder) { dataFolder = folder; Directory.CreateDirectory(folder); }

        string FileOf(string db) => Path.Combine(dataFolder, db + ".sqlite");

        /// <summary>The database's real name when its file exists (names compare case-insensitively).</summary>
        public string FindDatabase(string db)
        {
            if (string.Equals(db, "master", StringComparison.OrdinalIgnoreCase)) return "master";
            foreach (var f in Directory.GetFiles(dataFolder, "*.sqlite"))
                if (string.Equals(Path.GetFileNameWithoutExtension(f), db, StringComparison.OrdinalIgnoreCase)) return Path.GetFileNameWithoutExtension(f);
            return null;
        }

        sqlite3 Handle(string db)
        {
            if (!open.TryGetValue(db, out var c))
            {
                c = new SqliteConnection("Data Source=" + FileOf(db));
                c.Open();
                open[db] = c;
            }
            return c.Handle;
        }

        /// <summary>Runs one batch (or a procedure call) in database db; parameters come from sp_executesql.</summary>
        public List<Result> Execute(string db, string batch, Dictionary<string, object> parameters = null)
        {
            lock (gate)
            {
                var results = new List<Result>();
                try { Run(db, batch, parameters, results, 0); }
                catch (Exception ex) { results.Add(Result.Error(50000, 16, ex.Message)); }
                return results;
            }
        }

        void Run(string db, string batch, Dictionary<string, object> parameters, List<Result> results, int depth)
        {
            string text = string.Concat(Segments(batch).Select(x => x.Text)).Trim().TrimEnd(';').Trim();   // comments dropped
            Match m;
            if ((m = Regex.Match(text, @"^CREATE\s+DATABASE\s+\[?(\w+)\]?$", I)).Success)
            {
                if (FindDatabase(m.Groups[1].Value) != null)
                    results.Add(Result.Error(1801, 16, $"Database '{m.Groups[1].Value}' already exists. Choose a different database name."));
                else { Handle(m.Groups[1].Value); results.Add(new Result()); }
                return;
            }
            if ((m = Regex.Match(text, @"^CREATE\s+PROC(?:EDURE)?\s+(?:\[?dbo\]?\.)?\[?(\w+)\]?\s*(.*?)\bAS\b(.*)$", I)).Success)
            {
                EnsureProcedureTable(db);
                var r = Step(db, "INSERT INTO __procedures (name, params, body) VALUES (@n, @p, @b)",
                    new Dictionary<string, object> { ["@n"] = m.Groups[1].Value, ["@p"] = m.Groups[2].Value.Trim(), ["@b"] = m.Groups[3].Value.Trim() });
                results.Add(r.ErrorNumber == 0 ? new Result() : Result.Error(2714, 16, $"There is already an object named '{m.Groups[1].Value}' in the database."));
                return;
            }
            // A procedure called by name, with or without EXEC, with positional or @name = value literals.
            m = Regex.Match(text, @"^(EXEC(?:UTE)?\s+)?(?:\[?dbo\]?\.)?\[?(\w+)\]?(\s+.*|\s*)$", I);
            if (m.Success && !Regex.IsMatch(m.Groups[2].Value, "^(SELECT|INSERT|UPDATE|DELETE|CREATE|DROP|ALTER|WITH|PRAGMA|BEGIN|COMMIT|ROLLBACK|VALUES|REPLACE)$", I))
            {
                string name = m.Groups[2].Value;
                if (string.Equals(name, "sp_helpdb", StringComparison.OrdinalIgnoreCase)) { HelpDb(m.Groups[3].Value, results); return; }
                var proc = FindProcedure(db, name);
                if (proc != null) { CallProcedure(db, proc, m.Groups[3].Value, results, depth); return; }
                if (m.Groups[1].Success) { results.Add(Result.Error(2812, 16, $"Could not find stored procedure '{name}'.")); return; }
            }
            RunStatements(db, Translate(text), parameters, results);
        }

        void HelpDb(string args, List<Result> results)
        {
            var names = ParseArguments(args);
            string asked = names.Count > 0 ? Unquote(names[0].Value) : null;
            var rows = new List<object[]>();
            foreach (var f in Directory.GetFiles(dataFolder, "*.sqlite"))
            {
                string n = Path.GetFileNameWithoutExtension(f);
                if (asked == null || string.Equals(n, asked, StringComparison.OrdinalIgnoreCase))
                    rows.Add(new object[] { n, $"{new FileInfo(f).Length / 1048576.0:0.00} MB".Replace(',', '.') });
            }
            if (asked != null && rows.Count == 0)
            {
                results.Add(Result.Error(15010, 16, $"The database '{asked}' does not exist. Supply a valid database name. To see available databases, use sys.databases."));
                return;
            }
            results.Add(new Result { Columns = new List<Column> { new Column { Name = "name", Type = ColType.NVarChar }, new Column { Name = "db_size", Type = ColType.NVarChar } }, Rows = rows, Count = rows.Count, IsSelect = true });
        }

        // ---- procedures: kept as their T-SQL text in the table __procedures of the database file ----

        void EnsureProcedureTable(string db) =>
            Step(db, "CREATE TABLE IF NOT EXISTS __procedures (name TEXT PRIMARY KEY COLLATE NOCASE, params TEXT, body TEXT)", null);

        string[] FindProcedure(string db, string name)
        {
            EnsureProcedureTable(db);
            var r = Step(db, "SELECT name, params, body FROM __procedures WHERE name = @n", new Dictionary<string, object> { ["@n"] = name });
            return r.Rows != null && r.Rows.Count > 0 ? r.Rows[0].Select(v => v as string ?? "").ToArray() : null;
        }

        void CallProcedure(string db, string[] proc, string args, List<Result> results, int depth)
        {
            if (depth > 8) { results.Add(Result.Error(217, 16, "Maximum stored procedure nesting level exceeded (limit 8).")); return; }
            // Declared parameters: "@p type [= default] [OUTPUT]", comma-separated, optionally in parentheses.
            string decl = proc[1].Trim();
            if (decl.StartsWith("(") && decl.EndsWith(")")) decl = decl.Substring(1, decl.Length - 2);
            var declared = SplitTopLevel(decl).Select(p => Regex.Match(p, @"^\s*(@\w+)\s+[^=]*?(?:=\s*(.*?))?\s*(?:OUT(?:PUT)?)?\s*$", I)).Where(x => x.Success).ToList();
            var given = ParseArguments(args);
            var values = new Dictionary<string, string>(StringComparer.OrdinalIgnoreCase);
            for (int i = 0; i < declared.Count; i++)
            {
                string pname = declared[i].Groups[1].Value;
                var named = given.FirstOrDefault(g => string.Equals(g.Key, pname, StringComparison.OrdinalIgnoreCase));
                string v = named.Value ?? (i < given.Count && given[i].Key == null ? given[i].Value : null);
                if (v == null && declared[i].Groups[2].Success && declared[i].Groups[2].Value != "") v = declared[i].Groups[2].Value;
                if (v == null)
                {
                    results.Add(Result.Error(201, 16, $"Procedure or function '{proc[0]}' expects parameter '{pname}', which was not supplied."));
                    return;
                }
                values[pname] = v;
            }
            if (given.Count > declared.Count)
            {
                results.Add(Result.Error(8144, 16, $"Procedure or function {proc[0]} has too many arguments specified."));
                return;
            }
            var body = new StringBuilder();
            foreach (var seg in Segments(proc[2]))
                body.Append(seg.Code ? Regex.Replace(seg.Text, @"@\w+", x => values.TryGetValue(x.Value, out var lit) ? lit : x.Value) : seg.Text);
            string b = Regex.Replace(body.ToString().Trim(), @"^BEGIN\b(.*)\bEND$", "$1", I);
            Run(db, b, null, results, depth + 1);
            results.Add(new Result());
        }

        static List<string> SplitTopLevel(string s)
        {
            var parts = new List<string>(); int depth = 0, start = 0;
            for (int i = 0; i < s.Length; i++)
            {
                if (s[i] == '(') depth++; else if (s[i] == ')') depth--;
                else if (s[i] == ',' && depth == 0) { parts.Add(s.Substring(start, i - start)); start = i + 1; }
            }
            if (s.Trim() != "") parts.Add(s.Substring(start));
            return parts;
        }

        /// <summary>Arguments of a call: literals ('x', N'x', numbers, NULL), optionally "@name = literal".</summary>
        static List<KeyValuePair<string, string>> ParseArguments(string args)
        {
            var list = new List<KeyValuePair<string, string>>();
            foreach (Match a in Regex.Matches(args, @"\G\s*(?:(@\w+)\s*=\s*)?((?:N?'(?:[^']|'')*')|[-+]?[\d.]+|NULL|@\w+)\s*(?:,|$)", I))
                list.Add(new KeyValuePair<string, string>(a.Groups[1].Success ? a.Groups[1].Value : null, a.Groups[2].Value));
            return list;
        }

        static string Unquote(string lit)
        {
            if (lit.StartsWith("N'", StringComparison.OrdinalIgnoreCase)) lit = lit.Substring(1);
            return lit.StartsWith("'") ? lit.Substring(1, lit.Length - 2).Replace("''", "'") : lit;
        }

        // ---- T-SQL to SQLite ----

        struct Segment { public bool Code; public bool Literal; public string Text; }

        /// <summary>Splits SQL into code and protected pieces (string literals, [names], "names"); comments are dropped.</summary>
        static List<Segment> Segments(string sql)
        {
            var list = new List<Segment>(); var code = new StringBuilder();
            void Flush() { if (code.Length > 0) { list.Add(new Segment { Code = true, Text = code.ToString() }); code.Clear(); } }
            for (int i = 0; i < sql.Length; i++)
            {
                char c = sql[i];
                if (c == '\'' || c == '[' || c == '"')
                {
                    char close = c == '[' ? ']' : c;
                    int j = i + 1;
                    while (j < sql.Length && !(sql[j] == close && !(j + 1 < sql.Length && sql[j + 1] == close))) j += sql[j] == close ? 2 : 1;
                    Flush();
                    list.Add(new Segment { Literal = c == '\'', Text = sql.Substring(i, Math.Min(j + 1, sql.Length) - i) });
                    i = j;
                }
                else if (c == '-' && i + 1 < sql.Length && sql[i + 1] == '-') { while (i < sql.Length && sql[i] != '\n') i++; code.Append('\n'); }
                else if (c == '/' && i + 1 < sql.Length && sql[i + 1] == '*') { int e = sql.IndexOf("*/", i + 2); i = e < 0 ? sql.Length : e + 1; code.Append(' '); }
                else code.Append(c);
            }
            Flush();
            return list;
        }

        static readonly Regex DateLiteral = new Regex(@"^(\d{4})-?(\d\d)-?(\d\d)(?: (\d\d):(\d\d)(?::(\d\d)(?:[:.](\d{1,3}))?)?)?$");

        /// <summary>The date texts the code writes become 'yyyy-MM-dd HH:mm:ss.fff', the form datetime columns hold.</summary>
        public static string NormalizeDate(string s)
        {
            var m = DateLiteral.Match(s);
            if (!m.Success || (s.Length == 8)) return s;   // a bare 'yyyyMMdd' is left as a number
            string G(int g, string d) => m.Groups[g].Success ? m.Groups[g].Value : d;
            return $"{G(1, "")}-{G(2, "")}-{G(3, "")} {G(4, "00")}:{G(5, "00")}:{G(6, "00")}.{G(7, "0").PadRight(3, '0')}";
        }

        public static string Translate(string tsql)
        {
            var segs = Segments(tsql);
            var code = new StringBuilder();
            for (int i = 0; i < segs.Count; i++)
                code.Append(segs[i].Code ? segs[i].Text : (segs[i].Literal ? "\u0001" : "\u0003") + i + "\u0002");
            string s = code.ToString();
            s = Regex.Replace(s, @"(?<![\w@#$])N(?=\u0001)", "", I);                     // N'...' -> '...'
            s = Regex.Replace(s, @"\bWITH\s*\(\s*NOLOCK\s*\)", "", I);
            s = Regex.Replace(s, @"\bGETDATE\s*\(\s*\)", "strftime('%Y-%m-%d %H:%M:%f','now','localtime')", I);
            string limit = null;
            s = Regex.Replace(s, @"\bSELECT(\s+DISTINCT)?\s+TOP\s*\(?\s*(\d+)\s*\)?", x => { limit = x.Groups[2].Value; return "SELECT" + x.Groups[1].Value + " "; }, I);
            if (Regex.IsMatch(s, @"^\s*CREATE\s+TABLE\b", I) || Regex.IsMatch(s, @";\s*CREATE\s+TABLE\b", I))
            {
                s = Regex.Replace(s, @"\b(?:big)?int\s+IDENTITY\s*(?:\(\s*\d+\s*,\s*\d+\s*\))?(?:\s+NOT\s+NULL)?(?:\s+PRIMARY\s+KEY)?", "INTEGER PRIMARY KEY AUTOINCREMENT", I);
                s = Regex.Replace(s, @"\(\s*max\s*\)", "", I);
                s = Regex.Replace(s, @"\b(?:NON)?CLUSTERED\b", "", I);
                s = Regex.Replace(s, @"\b(n?varchar|n?char|n?text)\b(\s*\(\s*\d+\s*\))?", "$0 COLLATE NOCASE", I);
            }
            if (limit != null) s = s.TrimEnd().TrimEnd(';') + " LIMIT " + limit;
            return Regex.Replace(s, "[\u0001\u0003](\\d+)\u0002", x =>
            {
                var seg = segs[int.Parse(x.Groups[1].Value)];
                if (!seg.Literal) return seg.Text;
                string inner = seg.Text.Length >= 2 ? seg.Text.Substring(1, seg.Text.Length - 2) : "";
                string norm = NormalizeDate(inner);
                return norm == inner ? seg.Text : "'" + norm + "'";
            });
        }

        // ---- running statements on SQLite ----

        void RunStatements(string db, string sql, Dictionary<string, object> parameters, List<Result> results)
        {
            string rest = sql;
            while (!string.IsNullOrWhiteSpace(rest))
            {
                var r = Step(db, rest, parameters, out rest);
                if (r == null) break;
                results.Add(r);
                if (r.ErrorNumber != 0) break;
            }
        }

        Result Step(string db, string sql, Dictionary<string, object> parameters) => Step(db, sql, parameters, out _);

        /// <summary>Prepares and runs the first statement of sql; rest is what follows it.</summary>
        Result Step(string db, string sql, Dictionary<string, object> parameters, out string rest)
        {
            var h = Handle(db);
            int before = raw.sqlite3_total_changes(h);
            int rc = raw.sqlite3_prepare_v2(h, sql, out sqlite3_stmt st, out rest);
            if (rc != raw.SQLITE_OK) { rest = null; return MapError(db, h); }
            if (st == null || st.IsInvalid) return null;
            using (st)
            {
                for (int i = 1; i <= raw.sqlite3_bind_parameter_count(st); i++)
                {
                    string pn = raw.sqlite3_bind_parameter_name(st, i).utf8_to_string();
                    object v = null;
                    if (pn != null && parameters != null)
                        v = parameters.FirstOrDefault(p => string.Equals(p.Key, pn, StringComparison.OrdinalIgnoreCase)).Value;
                    Bind(st, i, v);
                }
                int n = raw.sqlite3_column_count(st);
                var rows = new List<object[]>();
                while ((rc = raw.sqlite3_step(st)) == raw.SQLITE_ROW)
                {
                    var row = new object[n];
                    for (int i = 0; i < n; i++)
                    {
                        switch (raw.sqlite3_column_type(st, i))
                        {
                            case raw.SQLITE_INTEGER: row[i] = raw.sqlite3_column_int64(st, i); break;
                            case raw.SQLITE_FLOAT: row[i] = raw.sqlite3_column_double(st, i); break;
                            case raw.SQLITE_BLOB: row[i] = raw.sqlite3_column_blob(st, i).ToArray(); break;
                            case raw.SQLITE_TEXT: row[i] = raw.sqlite3_column_text(st, i).utf8_to_string(); break;
                            default: row[i] = null; break;
                        }
                    }
                    rows.Add(row);
                }
                if (rc != raw.SQLITE_DONE) { rest = null; return MapError(db, h); }
                if (n == 0)   // SQL Server counts rows only for INSERT, UPDATE and DELETE
                    return new Result { Count = Regex.IsMatch(sql, @"^\s*(INSERT|UPDATE|DELETE)\b", I) ? raw.sqlite3_total_changes(h) - before : -1 };
                var cols = new List<Column>();
                for (int i = 0; i < n; i++)
                {
                    string decl = raw.sqlite3_column_decltype(st, i).utf8_to_string();
                    string name = raw.sqlite3_column_name(st, i).utf8_to_string() ?? "";
                    if (decl == null && name.Contains("(")) name = "";   // SQL Server leaves an expression unnamed
                    cols.Add(new Column { Name = name, Type = decl != null ? TypeOf(decl) : Infer(rows, i) });
                }
                foreach (var row in rows)
                    for (int i = 0; i < n; i++) row[i] = Convert(row[i], cols[i].Type);
                return new Result { Columns = cols, Rows = rows, Count = rows.Count, IsSelect = true };
            }
        }

        static void Bind(sqlite3_stmt st, int i, object v)
        {
            switch (v)
            {
                case null: raw.sqlite3_bind_null(st, i); break;
                case DBNull _: raw.sqlite3_bind_null(st, i); break;
                case bool b: raw.sqlite3_bind_int64(st, i, b ? 1 : 0); break;
                case long l: raw.sqlite3_bind_int64(st, i, l); break;
                case int n: raw.sqlite3_bind_int64(st, i, n); break;
                case short sh: raw.sqlite3_bind_int64(st, i, sh); break;
                case byte by: raw.sqlite3_bind_int64(st, i, by); break;
                case double d: raw.sqlite3_bind_double(st, i, d); break;
                case float f: raw.sqlite3_bind_double(st, i, f); break;
                case decimal m: raw.sqlite3_bind_double(st, i, (double)m); break;
                case byte[] bytes: raw.sqlite3_bind_blob(st, i, bytes); break;
                case DateTime dt: raw.sqlite3_bind_text(st, i, dt.ToString("yyyy-MM-dd HH:mm:ss.fff", CultureInfo.InvariantCulture)); break;
                default: raw.sqlite3_bind_text(st, i, NormalizeDate(v.ToString())); break;
            }
        }

        static ColType TypeOf(string decl)
        {
            string d = decl.ToLowerInvariant();
            if (d.Contains("bigint")) return ColType.BigInt;
            if (d.Contains("smallint")) return ColType.SmallInt;
            if (d.Contains("tinyint")) return ColType.TinyInt;
            if (d.Contains("int")) return ColType.Int;
            if (d == "bit") return ColType.Bit;
            if (d.Contains("date") || d.Contains("time")) return ColType.DateTime;
            if (d.Contains("float") || d.Contains("real") || d.Contains("doub") || d.Contains("decimal") || d.Contains("numeric") || d.Contains("money")) return ColType.Float;
            if (d.Contains("binary") || d.Contains("image") || d.Contains("blob")) return ColType.VarBinary;
            return ColType.NVarChar;
        }

        static ColType Infer(List<object[]> rows, int i)
        {
            var vals = rows.Select(r => r[i]).Where(v => v != null).ToList();
            if (vals.Count == 0) return ColType.NVarChar;
            if (vals.All(v => v is long)) return vals.All(v => (long)v >= int.MinValue && (long)v <= int.MaxValue) ? ColType.Int : ColType.BigInt;
            if (vals.All(v => v is long || v is double)) return ColType.Float;
            if (vals.All(v => v is byte[])) return ColType.VarBinary;
            return ColType.NVarChar;
        }

        /// <summary>A stored value as the column's SQL Server type, converted as SQL Server would have on insert.</summary>
        static object Convert(object v, ColType t)
        {
            if (v == null) return null;
            var inv = CultureInfo.InvariantCulture;
            switch (t)
            {
                case ColType.Int: case ColType.BigInt: case ColType.SmallInt: case ColType.TinyInt: case ColType.Bit:
                    long l = v is long x ? x : v is double d ? (long)d : double.TryParse(v as string ?? "", NumberStyles.Float, inv, out var p) ? (long)p : 0;
                    if (t == ColType.Bit) return l != 0 || (v is string sb && sb.Equals("true", StringComparison.OrdinalIgnoreCase));
                    return l;
                case ColType.Float:
                    return v is double dd ? dd : v is long ll ? ll : double.TryParse(v as string ?? "", NumberStyles.Float, inv, out var pf) ? pf : 0.0;
                case ColType.DateTime:
                    string s = v as string;
                    if (s == null) return null;
                    if (DateTime.TryParseExact(NormalizeDate(s), "yyyy-MM-dd HH:mm:ss.fff", inv, DateTimeStyles.None, out var dt)) return dt;
                    return DateTime.TryParse(s, inv, DateTimeStyles.None, out dt) ? dt : (object)null;
                case ColType.VarBinary:
                    return v is byte[] ? v : Encoding.UTF8.GetBytes(System.Convert.ToString(v, inv));
                default:
                    if (v is byte[] bs) return Encoding.UTF8.GetString(bs);
                    if (v is double dv) return dv.ToString("R", inv);
                    return System.Convert.ToString(v, inv);
            }
        }

        /// <summary>SQLite's error as the SQL Server error the callers look for.</summary>
        static Result MapError(string db, sqlite3 h)
        {
            string msg = raw.sqlite3_errmsg(h).utf8_to_string() ?? "";
            int ext = raw.sqlite3_extended_errcode(h);
            Match m;
            string Last(string n) => n.Substring(n.LastIndexOf('.') + 1);
            if ((m = Regex.Match(msg, @"^no such table: (\S+)")).Success)
                return Result.Error(208, 16, $"Invalid object name '{Last(m.Groups[1].Value)}'.");
            if ((m = Regex.Match(msg, @"^no such column: (\S+)")).Success)
                return Result.Error(207, 16, $"Invalid column name '{Last(m.Groups[1].Value)}'.");
            if ((m = Regex.Match(msg, @"^UNIQUE constraint failed: (\w+)\.")).Success && ext == 1555)
                return Result.Error(2627, 14, $"Violation of PRIMARY KEY constraint 'PK_{m.Groups[1].Value}'. Cannot insert duplicate key in object 'dbo.{m.Groups[1].Value}'.");
            if ((m = Regex.Match(msg, @"^NOT NULL constraint failed: (\w+)\.(\w+)")).Success)
                return Result.Error(515, 16, $"Cannot insert the value NULL into column '{m.Groups[2].Value}', table '{db}.dbo.{m.Groups[1].Value}'; column does not allow nulls. INSERT fails.");
            if ((m = Regex.Match(msg, @"^table (\S+) already exists")).Success)
                return Result.Error(2714, 16, $"There is already an object named '{m.Groups[1].Value}' in the database.");
            if ((m = Regex.Match(msg, "^near \"(.*)\": syntax error")).Success)
                return Result.Error(102, 15, $"Incorrect syntax near '{m.Groups[1].Value}'.");
            if (msg.StartsWith("incomplete input"))
                return Result.Error(102, 15, "Incorrect syntax near the end of the batch.");
            return Result.Error(50000, 16, msg);
        }
    }
}
