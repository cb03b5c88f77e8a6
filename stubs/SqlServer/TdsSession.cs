// Stands in for SQL Server's network side: one client connection speaking TDS (MS-TDS) as
// System.Data.SqlClient does: PRELOGIN without encryption, LOGIN7 with a SQL login, SQL batches,
// sp_executesql RPC with parameters, attention; answers with ENVCHANGE, LOGINACK, COLMETADATA, ROW,
// ERROR and DONE tokens.
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Net.Sockets;
using System.Text;

namespace SqlServerStandIn
{
    class TdsSession
    {
        const byte SqlBatch = 1, Rpc = 3, Reply = 4, Attention = 6, Login7 = 0x10, PreLogin = 0x12;
        static readonly byte[] Collation = { 0x09, 0x04, 0xD0, 0x00, 0x34 };   // SQL_Latin1_General_CP1_CI_AS
        readonly Stream net;
        readonly SqlEngine engine;
        readonly string user, password;
        int packetSize = 4096;
        string database;

        public TdsSession(TcpClient client, SqlEngine engine, string user, string password)
        {
            net = client.GetStream(); this.engine = engine; this.user = user; this.password = password;
        }

        public void Run()
        {
            while (true)
            {
                var (type, data) = ReadMessage();
                if (data == null) return;
                switch (type)
                {
                    case PreLogin: SendPreLogin(); break;
                    case Login7: if (!Login(data)) return; break;
                    case SqlBatch: Send(Tokens(engine.Execute(database, Encoding.Unicode.GetString(data, SkipHeaders(data), data.Length - SkipHeaders(data))), false)); break;
                    case Rpc: Send(RunRpc(data)); break;
                    case Attention: var t = new Tokens(); t.Done(0x0020, 0, 0); Send(t); break;
                    default: var e = new Tokens(); e.Error(50000, 16, "Request type " + type + " is not supported."); e.Done(0x0002, 0, 0); Send(e); break;
                }
            }
        }

        // ---- packets: 8-byte header (type, status, length big-endian, spid, packet id, window) ----

        (byte, byte[]) ReadMessage()
        {
            var body = new MemoryStream(); byte type = 0;
            var head = new byte[8];
            while (true)
            {
                if (!ReadExactly(head, 8)) return (0, null);
                type = head[0];
                int len = (head[2] << 8) | head[3];
                var part = new byte[len - 8];
                if (!ReadExactly(part, part.Length)) return (0, null);
                body.Write(part, 0, part.Length);
                if ((head[1] & 0x01) != 0) return (type, body.ToArray());
            }
        }

        bool ReadExactly(byte[] buf, int n)
        {
            for (int got = 0; got < n;)
            {
                int r;
                try { r = net.Read(buf, got, n - got); } catch (IOException) { return false; }
                if (r <= 0) return false;
                got += r;
            }
            return true;
        }

        void Send(Tokens t) => SendMessage(t.Buffer.ToArray());

        void SendMessage(byte[] data)
        {
            int room = packetSize - 8; byte id = 1;
            for (int off = 0; off < data.Length || off == 0; off += room)
            {
                int n = Math.Min(room, data.Length - off);
                bool last = off + n >= data.Length;
                var p = new byte[n + 8];
                p[0] = Reply; p[1] = (byte)(last ? 1 : 0); p[2] = (byte)((n + 8) >> 8); p[3] = (byte)(n + 8); p[6] = id++;
                Array.Copy(data, off, p, 8, n);
                net.Write(p, 0, p.Length);
                if (last) break;
            }
            net.Flush();
        }

        // ---- PRELOGIN: VERSION, ENCRYPTION = ENCRYPT_NOT_SUP, INSTOPT, THREADID, MARS off ----

        void SendPreLogin()
        {
            var opts = new (byte token, byte[] value)[] {
                (0, new byte[] { 11, 0, 0x08, 0x34, 0, 0 }), (1, new byte[] { 2 }), (2, new byte[] { 0 }), (3, new byte[4]), (4, new byte[] { 0 }) };
            var b = new List<byte>(); int off = opts.Length * 5 + 1;
            foreach (var o in opts) { b.Add(o.token); b.Add((byte)(off >> 8)); b.Add((byte)off); b.Add(0); b.Add((byte)o.value.Length); off += o.value.Length; }
            b.Add(0xFF);
            foreach (var o in opts) b.AddRange(o.value);
            SendMessage(b.ToArray());
        }

        // ---- LOGIN7 ----

        bool Login(byte[] d)
        {
            uint tdsVersion = BitConverter.ToUInt32(d, 4);
            int asked = BitConverter.ToInt32(d, 8);
            string Field(int at) => Encoding.Unicode.GetString(d, BitConverter.ToUInt16(d, at), BitConverter.ToUInt16(d, at + 2) * 2);
            string login = Field(40);
            var pw = new byte[BitConverter.ToUInt16(d, 46) * 2];
            Array.Copy(d, BitConverter.ToUInt16(d, 44), pw, 0, pw.Length);
            for (int i = 0; i < pw.Length; i++) { int x = pw[i] ^ 0xA5; pw[i] = (byte)(((x << 4) & 0xF0) | (x >> 4)); }
            string catalog = Field(68);
            if (catalog == "") catalog = "master";
            var t = new Tokens();
            if (login != user || Encoding.Unicode.GetString(pw) != password)
            {
                t.Error(18456, 14, $"Login failed for user '{login}'.", 1);
                t.Done(0x0002, 0, 0); Send(t); return false;
            }
            database = engine.FindDatabase(catalog);
            if (database == null)
            {
                t.Error(4060, 11, $"Cannot open database \"{catalog}\" requested by the login. The login failed.", 1);
                t.Error(18456, 14, $"Login failed for user '{login}'.", 1);
                t.Done(0x0002, 0, 0); Send(t); return false;
            }
            if (asked >= 512 && asked <= 32767) packetSize = asked;
            t.EnvChange(1, database, "master");
            t.EnvChangeBytes(7, Collation);
            uint version = Math.Min(tdsVersion, 0x74000004u);
            t.LoginAck(version);
            t.EnvChange(4, packetSize.ToString(), packetSize.ToString());
            t.Done(0, 0, 0);
            Send(t);
            return true;
        }

        /// <summary>Length of ALL_HEADERS (TDS 7.2+), which starts batches and RPC requests.</summary>
        static int SkipHeaders(byte[] d) => d.Length >= 4 ? BitConverter.ToInt32(d, 0) : 0;

        // ---- RPC: sp_executesql (procedure id 10 or by name) with its statement, declarations and values ----

        Tokens RunRpc(byte[] d)
        {
            int p = SkipHeaders(d);
            int nameLen = BitConverter.ToUInt16(d, p); p += 2;
            string proc;
            if (nameLen == 0xFFFF) { int id = BitConverter.ToUInt16(d, p); p += 2; proc = id == 10 ? "sp_executesql" : "#" + id; }
            else { proc = Encoding.Unicode.GetString(d, p, nameLen * 2); p += nameLen * 2; }
            p += 2;   // option flags
            var values = new List<KeyValuePair<string, object>>();
            while (p < d.Length)
            {
                int nl = d[p++];
                string pname = Encoding.Unicode.GetString(d, p, nl * 2); p += nl * 2;
                p++;   // status flags
                values.Add(new KeyValuePair<string, object>(pname, ReadValue(d, ref p)));
            }
            var t = new Tokens();
            if (!string.Equals(proc, "sp_executesql", StringComparison.OrdinalIgnoreCase) || values.Count == 0)
            {
                t.Error(2812, 16, $"Could not find stored procedure '{proc}'.");
                t.Done(0x0002, 0, 0);
                return t;
            }
            var parms = new Dictionary<string, object>(StringComparer.OrdinalIgnoreCase);
            foreach (var v in values.Skip(2)) parms[v.Key] = v.Value;
            var inner = Tokens(engine.Execute(database, values[0].Value as string ?? "", parms), true);
            inner.ReturnStatus(0);
            inner.Done(0, 0, 0, 0xFE);
            return inner;
        }

        /// <summary>Reads one parameter's TYPE_INFO and value; returns null for NULL.</summary>
        static object ReadValue(byte[] d, ref int p)
        {
            byte type = d[p++];
            switch (type)
            {
                case 0x26: case 0x68: case 0x6D: case 0x6F: case 0x24:   // INTN, BITN, FLTN, DATETIMN, GUID
                {
                    p++;   // max length
                    int len = d[p++];
                    if (len == 0) return null;
                    var v = new byte[len]; Array.Copy(d, p, v, 0, len); p += len;
                    if (type == 0x26) return len == 1 ? v[0] : len == 2 ? BitConverter.ToInt16(v, 0) : len == 4 ? BitConverter.ToInt32(v, 0) : BitConverter.ToInt64(v, 0);
                    if (type == 0x68) return v[0] != 0;
                    if (type == 0x6D) return len == 4 ? BitConverter.ToSingle(v, 0) : BitConverter.ToDouble(v, 0);
                    if (type == 0x24) return new Guid(v).ToString();
                    if (len == 4) return new DateTime(1900, 1, 1).AddDays(BitConverter.ToUInt16(v, 0)).AddMinutes(BitConverter.ToUInt16(v, 2));
                    return new DateTime(1900, 1, 1).AddDays(BitConverter.ToInt32(v, 0)).AddMilliseconds(Math.Round(BitConverter.ToUInt32(v, 4) * 10 / 3.0));
                }
                case 0x6A: case 0x6C:   // DECIMALN, NUMERICN
                {
                    p++; p++; byte scale = d[p++];
                    int len = d[p++];
                    if (len == 0) return null;
                    bool positive = d[p] == 1;
                    decimal m = 0;
                    for (int i = len - 1; i >= 1; i--) m = m * 256 + d[p + i];
                    p += len;
                    for (int i = 0; i < scale; i++) m /= 10;
                    return positive ? m : -m;
                }
                case 0xE7: case 0xEF: case 0xA7: case 0xAF: case 0xA5: case 0xAD:   // (N)VARCHAR, (N)CHAR, VARBINARY, BINARY
                {
                    int max = BitConverter.ToUInt16(d, p); p += 2;
                    bool text = type != 0xA5 && type != 0xAD;
                    if (text) p += 5;
                    byte[] v;
                    if (max == 0xFFFF) v = ReadPlp(d, ref p);
                    else
                    {
                        int len = BitConverter.ToUInt16(d, p); p += 2;
                        if (len == 0xFFFF) return null;
                        v = new byte[len]; Array.Copy(d, p, v, 0, len); p += len;
                    }
                    if (v == null) return null;
                    if (!text) return v;
                    return type == 0xE7 || type == 0xEF ? Encoding.Unicode.GetString(v) : Encoding.Latin1.GetString(v);
                }
                case 0x63: case 0x23: case 0x22:   // NTEXT, TEXT, IMAGE
                {
                    p += 4;
                    if (type != 0x22) p += 5;
                    int len = BitConverter.ToInt32(d, p); p += 4;
                    if (len == -1) return null;
                    var v = new byte[len]; Array.Copy(d, p, v, 0, len); p += len;
                    return type == 0x63 ? Encoding.Unicode.GetString(v) : type == 0x23 ? Encoding.Latin1.GetString(v) : v;
                }
                default: throw new InvalidDataException("Parameter type 0x" + type.ToString("X2") + " is not supported.");
            }
        }

        static byte[] ReadPlp(byte[] d, ref int p)
        {
            ulong total = BitConverter.ToUInt64(d, p); p += 8;
            if (total == ulong.MaxValue) return null;
            var ms = new MemoryStream();
            while (true)
            {
                int n = BitConverter.ToInt32(d, p); p += 4;
                if (n == 0) return ms.ToArray();
                ms.Write(d, p, n); p += n;
            }
        }

        /// <summary>The engine's results as tokens; inProc: DONEINPROC for statements of an RPC.</summary>
        static Tokens Tokens(List<Result> results, bool inProc)
        {
            var t = new Tokens();
            for (int i = 0; i < results.Count; i++)
            {
                var r = results[i];
                bool more = inProc || i < results.Count - 1;
                byte doneToken = inProc ? (byte)0xFF : (byte)0xFD;
                if (r.ErrorNumber != 0)
                {
                    t.Error(r.ErrorNumber, r.ErrorClass, r.ErrorText);
                    t.Done((ushort)(0x0002 | (more ? 1 : 0)), 0, 0, doneToken);
                    continue;
                }
                if (r.Columns != null) { t.ColMetadata(r.Columns); foreach (var row in r.Rows) t.Row(r.Columns, row); }
                ushort status = (ushort)((more ? 1 : 0) | (r.Count >= 0 ? 0x10 : 0));
                t.Done(status, (ushort)(r.IsSelect ? 0xC1 : r.Count >= 0 ? 0xC3 : 0), Math.Max(r.Count, 0), doneToken);
            }
            if (results.Count == 0) t.Done((ushort)(inProc ? 1 : 0), 0, 0, inProc ? (byte)0xFF : (byte)0xFD);
            return t;
        }
    }

    /// <summary>Builds the token stream of one reply message.</summary>
    class Tokens
    {
        public readonly MemoryStream Buffer = new MemoryStream();
        void B(byte v) => Buffer.WriteByte(v);
        void U16(int v) { B((byte)v); B((byte)(v >> 8)); }
        void U32(uint v) { U16((int)(v & 0xFFFF)); U16((int)(v >> 16)); }
        void Bytes(byte[] v) => Buffer.Write(v, 0, v.Length);
        void BVarChar(string s) { B((byte)s.Length); Bytes(Encoding.Unicode.GetBytes(s)); }

        /// <summary>Writes a token whose body is preceded by its USHORT length.</summary>
        void Sized(byte token, Action body)
        {
            B(token);
            long at = Buffer.Position; U16(0);
            body();
            long end = Buffer.Position; Buffer.Position = at; U16((int)(end - at - 2)); Buffer.Position = end;
        }

        public void EnvChange(byte type, string newValue, string oldValue) => Sized(0xE3, () => { B(type); BVarChar(newValue); BVarChar(oldValue); });
        public void EnvChangeBytes(byte type, byte[] newValue) => Sized(0xE3, () => { B(type); B((byte)newValue.Length); Bytes(newValue); B(0); });

        public void LoginAck(uint version) => Sized(0xAD, () =>
        {
            B(1); B((byte)(version >> 24)); B((byte)(version >> 16)); B((byte)(version >> 8)); B((byte)version);
            BVarChar("Microsoft SQL Server"); B(11); B(0); B(0x08); B(0x34);
        });

        public void Error(int number, byte cls, string text, byte state = 1) => Sized(0xAA, () =>
        {
            U32((uint)number); B(state); B(cls);
            U16(text.Length); Bytes(Encoding.Unicode.GetBytes(text));
            BVarChar("127.0.0.1"); BVarChar(""); U32(1);
        });

        public void Done(ushort status, ushort curCmd, long count, byte token = 0xFD)
        {
            B(token); U16(status); U16(curCmd); U32((uint)count); U32((uint)(count >> 32));
        }

        public void ReturnStatus(int value) { B(0x79); U32((uint)value); }

        public void ColMetadata(List<Column> cols)
        {
            B(0x81); U16(cols.Count);
            foreach (var c in cols)
            {
                U32(0); U16(0x0001);   // user type; flags: nullable
                switch (c.Type)
                {
                    case ColType.Int: B(0x26); B(4); break;
                    case ColType.BigInt: B(0x26); B(8); break;
                    case ColType.SmallInt: B(0x26); B(2); break;
                    case ColType.TinyInt: B(0x26); B(1); break;
                    case ColType.Bit: B(0x68); B(1); break;
                    case ColType.DateTime: B(0x6F); B(8); break;
                    case ColType.Float: B(0x6D); B(8); break;
                    case ColType.VarBinary: B(0xA5); U16(0xFFFF); break;
                    default: B(0xE7); U16(0xFFFF); Bytes(new byte[] { 0x09, 0x04, 0xD0, 0x00, 0x34 }); break;
                }
                BVarChar(c.Name);
            }
        }

        public void Row(List<Column> cols, object[] row)
        {
            B(0xD1);
            for (int i = 0; i < cols.Count; i++)
            {
                object v = row[i];
                switch (cols[i].Type)
                {
                    case ColType.Int: if (v == null) B(0); else { B(4); U32((uint)(int)(long)v); } break;
                    case ColType.BigInt: if (v == null) B(0); else { B(8); long l = (long)v; U32((uint)l); U32((uint)(l >> 32)); } break;
                    case ColType.SmallInt: if (v == null) B(0); else { B(2); U16((int)(long)v); } break;
                    case ColType.TinyInt: if (v == null) B(0); else { B(1); B((byte)(long)v); } break;
                    case ColType.Bit: if (v == null) B(0); else { B(1); B((bool)v ? (byte)1 : (byte)0); } break;
                    case ColType.Float: if (v == null) B(0); else { B(8); Bytes(BitConverter.GetBytes(System.Convert.ToDouble(v))); } break;
                    case ColType.DateTime:
                        if (v == null) B(0);
                        else
                        {
                            var dt = (DateTime)v; var day = new DateTime(1900, 1, 1);
                            B(8); U32((uint)(int)(dt.Date - day).TotalDays); U32((uint)Math.Round(dt.TimeOfDay.TotalMilliseconds * 0.3));
                        }
                        break;
                    default:
                        if (v == null) { U32(0xFFFFFFFF); U32(0xFFFFFFFF); break; }
                        byte[] data = v as byte[] ?? Encoding.Unicode.GetBytes((string)v);
                        U32((uint)data.Length); U32(0);
                        if (data.Length > 0) { U32((uint)data.Length); Bytes(data); }
                        U32(0);
                        break;
                }
            }
        }
    }
}
