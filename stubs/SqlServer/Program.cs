// Stands in for Microsoft SQL Server (version 10.50) in tests and trials: a small TDS server on
// 127.0.0.1 that speaks what System.Data.SqlClient (Mono's managed TDS client) sends: PRELOGIN
// without encryption, LOGIN7 with SQL authentication, SQL batches, RPC sp_executesql and attention.
// Its databases are T-SQL seed files loaded into SQLite; see Database.cs and Translator.cs.
//
// Usage: SqlServer <port> <login> <password> NAME=seed.sql [NAME2=seed2.sql ...]
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Net;
using System.Net.Sockets;
using System.Runtime.InteropServices;
using System.Text;
using System.Threading;

namespace SqlServerStandIn
{
    /// <summary>
    /// Serves TDS on loopback: Main loads each NAME=seed database and builds every catalog before
    /// accepting connections, then each client gets a background Session thread that reads whole
    /// TDS messages and answers them from Database.Run. Unlike SQL Server, it offers no encryption,
    /// refuses integrated security, runs only SQL batches and sp_executesql, and sizes string and
    /// binary result columns partly from the values it returns.
    /// </summary>
    static class Program
    {
        public static string Login, Password;
        public static readonly List<Database> Databases = new List<Database>();

        static int Main(string[] args)
        {
            if (args.Length < 3 || !int.TryParse(args[0], out int port))
            {
                Console.Error.WriteLine("usage: SqlServer <port> <login> <password> NAME=seed.sql [NAME2=seed2.sql ...]");
                return 2;
            }
            Login = args[1];
            Password = args[2];
            Databases.Add(new Database("master", 1, () => Databases));
            foreach (var a in args.Skip(3))
            {
                int eq = a.IndexOf('=');
                if (eq <= 0) { Console.Error.WriteLine("expected NAME=seed.sql: " + a); return 2; }
                var db = new Database(a.Substring(0, eq), Databases.Count + 1, () => Databases);
                try { db.Load(a.Substring(eq + 1)); }
                catch (Exception e) { Console.Error.WriteLine(e.Message); return 1; }
                Databases.Add(db);
            }
            try { foreach (var db in Databases) db.BuildCatalog(Databases); }
            catch (Exception e) { Console.Error.WriteLine(e.Message); return 1; }

            var listener = new TcpListener(IPAddress.Loopback, port);
            listener.Start();
            Action<PosixSignalContext> stop = c => { c.Cancel = true; listener.Stop(); };
            using var term = PosixSignalRegistration.Create(PosixSignal.SIGTERM, stop);
            using var interrupt = PosixSignalRegistration.Create(PosixSignal.SIGINT, stop);
            Console.WriteLine("listening on " + port);
            while (true)
            {
                TcpClient client;
                try { client = listener.AcceptTcpClient(); }
                catch (Exception e) when (e is SocketException || e is ObjectDisposedException || e is InvalidOperationException) { return 0; }
                new Thread(() => new Session(client).Run()) { IsBackground = true }.Start();
            }
        }
    }

    /// <summary>One client connection.</summary>
    class Session
    {
        const string ServerName = "SQLSTANDIN";
        static readonly byte[] CollationBytes = { 0x09, 0x04, 0xD0, 0x00, 0x34 }; // SQL_Latin1_General_CP1_CI_AS
        readonly TcpClient client;
        readonly NetworkStream net;
        Database db;
        int packetSize = 4096;
        byte packetId;

        public Session(TcpClient client)
        {
            this.client = client;
            net = client.GetStream();
        }

        public void Run()
        {
            try
            {
                while (true)
                {
                    var (type, data) = ReadMessage();
                    if (data == null) return;
                    switch (type)
                    {
                        case 0x12: Send(PreLogin()); break;
                        case 0x10: if (!Login(data)) return; break;
                        case 0x01:
                            Respond(db.Run(Encoding.Unicode.GetString(data, Headers(data), data.Length - Headers(data)), null), false);
                            break;
                        case 0x03: Rpc(data); break;
                        // Attention is acknowledged with DONE status 0x20 only after the earlier
                        // request has already been answered on this thread, so nothing is
                        // cancelled, whereas SQL Server stops the running request.
                        case 0x06: Send(Token(w => Done(w, 0xFD, 0x20, 0))); break;
                        default: Respond((new List<Result>(), new SqlError(50000, $"The SQL Server stand-in does not serve TDS requests of type {type}.")), false); break;
                    }
                }
            }
            catch (Exception e) when (e is IOException || e is SocketException || e is ObjectDisposedException) { }
            catch (Exception e) { Console.Error.WriteLine("connection dropped: " + e); }
            finally { client.Close(); }
        }

        // ---- packets -------------------------------------------------------------------------

        (byte, byte[]) ReadMessage()
        {
            var body = new MemoryStream();
            while (true)
            {
                var h = ReadExact(8);
                if (h == null) return (0, null);
                var part = ReadExact((h[2] << 8 | h[3]) - 8);
                if (part == null) return (0, null);
                body.Write(part);
                if ((h[1] & 1) != 0) return (h[0], body.ToArray());
            }
        }

        byte[] ReadExact(int n)
        {
            var buf = new byte[Math.Max(n, 0)];
            for (int off = 0; off < n;)
            {
                int got = net.Read(buf, off, n - off);
                if (got == 0) return null;
                off += got;
            }
            return buf;
        }

        void Send(byte[] data)
        {
            int off = 0;
            do
            {
                int n = Math.Min(packetSize - 8, data.Length - off);
                bool last = off + n >= data.Length;
                net.Write(new byte[] { 4, (byte)(last ? 1 : 0), (byte)((n + 8) >> 8), (byte)(n + 8), 0, 0, packetId++, 0 });
                net.Write(data, off, n);
                off += n;
            } while (off < data.Length);
        }

        static byte[] Token(Action<BinaryWriter> write)
        {
            var ms = new MemoryStream();
            using (var w = new BinaryWriter(ms, Encoding.Unicode, true)) write(w);
            return ms.ToArray();
        }

        /// <summary>Length of the ALL_HEADERS block that starts SQL batch and RPC requests.</summary>
        static int Headers(byte[] data) => data.Length >= 4 ? BitConverter.ToInt32(data, 0) : 0;

        // ---- login ---------------------------------------------------------------------------

        static byte[] PreLogin()
        {
            // options VERSION, ENCRYPTION (2 = not supported), INSTOPT, MARS; then their data
            byte[] opts = { 0, 0, 21, 0, 6, 1, 0, 27, 0, 1, 2, 0, 28, 0, 1, 4, 0, 29, 0, 1, 0xFF };
            byte[] data = { 10, 50, 0x06, 0x40, 0, 0, 2, 0, 0 };
            return opts.Concat(data).ToArray();
        }

        bool Login(byte[] d)
        {
            string Str(int at) => Encoding.Unicode.GetString(d, BitConverter.ToUInt16(d, at), BitConverter.ToUInt16(d, at + 2) * 2);
            var pwd = d.Skip(BitConverter.ToUInt16(d, 44)).Take(BitConverter.ToUInt16(d, 46) * 2)
                .Select(b => (byte)((b ^ 0xA5) << 4 & 0xF0 | (b ^ 0xA5) >> 4)).ToArray();
            string user = Str(40), password = Encoding.Unicode.GetString(pwd), database = Str(68);
            int requested = BitConverter.ToInt32(d, 8);
            // Bit 0x80 of OptionFlags2 requests integrated Windows security; such logins fail here
            // with error 18456, whereas SQL Server can accept them.
            if ((d[25] & 0x80) != 0 || !user.Equals(Program.Login, StringComparison.OrdinalIgnoreCase) || password != Program.Password)
                return LoginFailed(null, user);
            db = Program.Databases.FirstOrDefault(x => x.Name.Equals(database == "" ? "master" : database, StringComparison.OrdinalIgnoreCase));
            if (db == null)
                return LoginFailed(new SqlError(4060, $"Cannot open database \"{database}\" requested by the login. The login failed.", 11), user);
            int size = requested >= 512 && requested <= 32767 ? requested : 4096;
            Send(Token(w =>
            {
                EnvChange(w, 1, db.Name, "master");
                w.Write((byte)0xE3);
                w.Write((ushort)8);
                w.Write((byte)7);
                w.Write((byte)5);
                w.Write(CollationBytes);
                w.Write((byte)0);
                EnvChange(w, 2, "us_english", "");
                const string prog = "Microsoft SQL Server";
                w.Write((byte)0xAD);
                w.Write((ushort)(1 + 4 + 1 + prog.Length * 2 + 4));
                w.Write((byte)1);
                w.Write(new byte[] { 0x73, 0x0B, 0x00, 0x03 }); // TDS 7.3B, as SQL Server 2008 R2
                BVarchar(w, prog);
                w.Write(new byte[] { 10, 50, 0x06, 0x40 }); // 10.50.1600
                EnvChange(w, 4, size.ToString(), "4096");
                Done(w, 0xFD, 0, 0);
            }));
            packetSize = size;
            return true;
        }

        bool LoginFailed(SqlError first, string user)
        {
            Send(Token(w =>
            {
                if (first != null) Error(w, first);
                Error(w, new SqlError(18456, $"Login failed for user '{user}'.", 14));
                Done(w, 0xFD, 0x02, 0);
            }));
            return false;
        }

        static void EnvChange(BinaryWriter w, byte type, string now, string old)
        {
            w.Write((byte)0xE3);
            w.Write((ushort)(3 + (now.Length + old.Length) * 2));
            w.Write(type);
            BVarchar(w, now);
            BVarchar(w, old);
        }

        static void BVarchar(BinaryWriter w, string s)
        {
            w.Write((byte)s.Length);
            w.Write(Encoding.Unicode.GetBytes(s));
        }

        static void Error(BinaryWriter w, SqlError e)
        {
            string msg = e.Message.Length > 4000 ? e.Message.Substring(0, 4000) : e.Message;
            w.Write((byte)0xAA);
            w.Write((ushort)(4 + 1 + 1 + 2 + msg.Length * 2 + 1 + ServerName.Length * 2 + 1 + 4));
            w.Write(e.Number);
            w.Write((byte)1);
            w.Write(e.Class);
            w.Write((ushort)msg.Length);
            w.Write(Encoding.Unicode.GetBytes(msg));
            BVarchar(w, ServerName);
            BVarchar(w, "");
            w.Write(1);
        }

        static void Done(BinaryWriter w, byte token, ushort status, long count, ushort cmd = 0)
        {
            w.Write(token);
            w.Write(status);
            w.Write(cmd);
            w.Write(count);
        }

        // ---- RPC -----------------------------------------------------------------------------

        void Rpc(byte[] d)
        {
            var r = new Reader(d) { Pos = Headers(d) };
            ushort len = r.U16();
            // Only sp_executesql, by name or by procedure id 10, runs; other procedures get error
            // 2812 below, whereas SQL Server runs any stored procedure.
            string proc = len == 0xFFFF ? (r.U16() == 10 ? "sp_executesql" : "(procedure id)") : r.Chars(len);
            r.U16(); // option flags
            var values = new List<(string, object)>();
            try
            {
                // Stops at the first batch separator, so later RPC calls in the same request are
                // ignored, unlike SQL Server, which runs each; the status byte is dropped, so
                // output parameters are never returned.
                while (r.Pos < d.Length && d[r.Pos] != 0x80 && d[r.Pos] != 0xFF)
                {
                    string name = r.Chars(r.U8());
                    r.U8(); // status flags
                    values.Add((name, r.Value()));
                }
            }
            catch (Exception e) when (!(e is IOException))
            {
                Respond((new List<Result>(), new SqlError(8016, "The incoming RPC request has an invalid parameter: " + e.Message)), true);
                return;
            }
            if (!proc.Equals("sp_executesql", StringComparison.OrdinalIgnoreCase) || values.Count == 0 || !(values[0].Item2 is string sql))
            {
                Respond((new List<Result>(), new SqlError(2812, $"Could not find stored procedure '{proc}'.")), true);
                return;
            }
            var ps = new Dictionary<string, object>(StringComparer.OrdinalIgnoreCase);
            // The parameter declaration list in the second argument is skipped, so values keep the
            // types they arrived in; SQL Server checks them against it and converts them.
            foreach (var (name, value) in values.Skip(2)) ps[name.StartsWith("@") ? name : "@" + name] = value;
            Respond(db.Run(sql, ps), true);
        }

        // ---- results -------------------------------------------------------------------------

        void Respond((List<Result> results, SqlError error) run, bool rpc)
        {
            byte[] data;
            try { data = Response(run, rpc); }
            catch (Exception e) { data = Response((new List<Result>(), e as SqlError ?? new SqlError(50000, e.Message)), rpc); }
            Send(data);
        }

        static byte[] Response((List<Result> results, SqlError error) run, bool rpc)
        {
            byte done = rpc ? (byte)0xFF : (byte)0xFD;
            return Token(w =>
            {
                var results = run.results;
                for (int i = 0; i < results.Count; i++)
                {
                    bool more = rpc || run.error != null || i < results.Count - 1;
                    var res = results[i];
                    if (res.Names != null)
                    {
                        ResultSet(w, res);
                        Done(w, done, (ushort)(0x10 | (more ? 1 : 0)), res.Rows.Count, 0xC1);
                    }
                    else if (res.Count >= 0) Done(w, done, (ushort)(0x10 | (more ? 1 : 0)), res.Count);
                    else Done(w, done, (ushort)(more ? 1 : 0), 0);
                }
                if (run.error != null)
                {
                    Error(w, run.error);
                    Done(w, rpc ? (byte)0xFE : (byte)0xFD, 0x02, 0);
                }
                else if (rpc)
                {
                    // Return status is always 0 and no RETURNVALUE tokens follow, where SQL Server
                    // reports the real status and the output values.
                    w.Write((byte)0x79);
                    w.Write(0);
                    Done(w, 0xFE, 0, 0);
                }
                else if (results.Count == 0) Done(w, 0xFD, 0, 0);
            });
        }

        static void ResultSet(BinaryWriter w, Result res)
        {
            int n = res.Names.Count;
            var maxLen = new int[n];
            w.Write((byte)0x81);
            w.Write((ushort)n);
            for (int i = 0; i < n; i++)
            {
                var t = res.Types[i];
                w.Write(0); // user type
                // Every column is flagged nullable, unlike SQL Server, which reports each column's
                // real nullability.
                w.Write((ushort)1); // nullable
                switch (t.Name)
                {
                    case "tinyint": IntN(w, 0x26, 1); break;
                    case "smallint": IntN(w, 0x26, 2); break;
                    case "int": IntN(w, 0x26, 4); break;
                    case "bigint": IntN(w, 0x26, 8); break;
                    case "bit": IntN(w, 0x68, 1); break;
                    case "float": IntN(w, 0x6D, 8); break;
                    case "real": IntN(w, 0x6D, 4); break;
                    // Money types go out as decimal, not as the MONEYN type SQL Server sends.
                    case "decimal": case "numeric": case "money": case "smallmoney":
                        IntN(w, 0x6A, 17);
                        w.Write(t.Prec);
                        w.Write(t.Scale);
                        break;
                    // smalldatetime goes out as an 8-byte datetime, whereas SQL Server sends it in
                    // 4 bytes.
                    case "datetime": case "smalldatetime": IntN(w, 0x6F, 8); break;
                    case "date": w.Write((byte)0x28); break;
                    case "time": IntN(w, 0x29, 7); break;
                    case "datetime2": IntN(w, 0x2A, 7); break;
                    case "datetimeoffset": IntN(w, 0x2B, 7); break;
                    case "uniqueidentifier": IntN(w, 0x24, 16); break;
                    case "binary": case "varbinary": case "image":
                        int bytes = Math.Max(t.Len, res.Rows.Select(row => (row[i] as byte[])?.Length ?? 0).DefaultIfEmpty(0).Max());
                        maxLen[i] = t.Len < 0 || bytes > 8000 ? 0xFFFF : Math.Max(bytes, 1);
                        w.Write((byte)0xA5);
                        w.Write((ushort)maxLen[i]);
                        break;
                    // char, varchar, text, xml and any other unlisted type land here and are sent
                    // as UTF-16 nvarchar sized from the declaration or the longest value, whereas
                    // SQL Server keeps varchar 8-bit and uses the declared size.
                    default:
                        int chars = Math.Max(t.Len, res.Rows.Select(row => (row[i] as string)?.Length ?? 0).DefaultIfEmpty(0).Max());
                        maxLen[i] = t.Len < 0 || chars > 4000 ? 0xFFFF : Math.Max(chars, 1) * 2;
                        w.Write((byte)0xE7);
                        w.Write((ushort)maxLen[i]);
                        w.Write(CollationBytes);
                        break;
                }
                BVarchar(w, res.Names[i]);
            }
            foreach (var row in res.Rows)
            {
                w.Write((byte)0xD1);
                for (int i = 0; i < n; i++) Value(w, res.Types[i], row[i], maxLen[i] == 0xFFFF);
            }
        }

        static void IntN(BinaryWriter w, byte type, byte len)
        {
            w.Write(type);
            w.Write(len);
        }

        static void Value(BinaryWriter w, SqlType t, object v, bool plp)
        {
            if (v == null)
            {
                if (plp) w.Write(ulong.MaxValue);
                else if (t.Name.Contains("char") || t.Name.Contains("text") || t.Name.Contains("binary") || t.Name == "image" || t.Name == "xml") w.Write((ushort)0xFFFF);
                else w.Write((byte)0);
                return;
            }
            switch (v)
            {
                case byte b: w.Write((byte)1); w.Write(b); break;
                case short s: w.Write((byte)2); w.Write(s); break;
                case int i: w.Write((byte)4); w.Write(i); break;
                case long l: w.Write((byte)8); w.Write(l); break;
                case bool b: w.Write((byte)1); w.Write(b); break;
                case double f: w.Write((byte)8); w.Write(f); break;
                case float f: w.Write((byte)4); w.Write(f); break;
                case decimal m:
                    var bits = decimal.GetBits(decimal.Truncate(Math.Abs(m) * Pow10(t.Scale)));
                    w.Write((byte)17);
                    w.Write((byte)(m < 0 ? 0 : 1));
                    w.Write(bits[0]);
                    w.Write(bits[1]);
                    w.Write(bits[2]);
                    w.Write(0);
                    break;
                case DateTime dt when t.Name == "datetime" || t.Name == "smalldatetime":
                    int days = (dt.Date - new DateTime(1900, 1, 1)).Days;
                    long ticks = (long)Math.Round(dt.TimeOfDay.Ticks / 10000.0 * 0.3);
                    if (ticks >= 24L * 3600 * 300) { days++; ticks = 0; }
                    w.Write((byte)8);
                    w.Write(days);
                    w.Write((uint)ticks);
                    break;
                case DateTime dt when t.Name == "date":
                    w.Write((byte)3);
                    Bytes(w, (dt.Date - DateTime.MinValue).Days, 3);
                    break;
                case DateTime dt:
                    w.Write((byte)8);
                    Bytes(w, dt.TimeOfDay.Ticks, 5);
                    Bytes(w, (dt.Date - DateTime.MinValue).Days, 3);
                    break;
                case TimeSpan ts:
                    w.Write((byte)5);
                    Bytes(w, ts.Ticks, 5);
                    break;
                case DateTimeOffset dto:
                    w.Write((byte)10);
                    Bytes(w, dto.UtcDateTime.TimeOfDay.Ticks, 5);
                    Bytes(w, (dto.UtcDateTime.Date - DateTime.MinValue).Days, 3);
                    w.Write((short)dto.Offset.TotalMinutes);
                    break;
                case Guid g: w.Write((byte)16); w.Write(g.ToByteArray()); break;
                default:
                    var data = v as byte[] ?? Encoding.Unicode.GetBytes((string)v);
                    if (plp)
                    {
                        w.Write((ulong)data.Length);
                        if (data.Length > 0) { w.Write(data.Length); w.Write(data); }
                        w.Write(0);
                    }
                    else
                    {
                        w.Write((ushort)data.Length);
                        w.Write(data);
                    }
                    break;
            }
        }

        static decimal Pow10(int n)
        {
            decimal p = 1;
            for (int i = 0; i < n; i++) p *= 10;
            return p;
        }

        static void Bytes(BinaryWriter w, long value, int count)
        {
            for (int i = 0; i < count; i++) w.Write((byte)(value >> (8 * i)));
        }
    }

    /// <summary>Reads RPC parameters.</summary>
    class Reader
    {
        readonly byte[] d;
        public int Pos;

        public Reader(byte[] data) { d = data; }

        public byte U8() => d[Pos++];
        public ushort U16() { Pos += 2; return BitConverter.ToUInt16(d, Pos - 2); }
        public int I32() { Pos += 4; return BitConverter.ToInt32(d, Pos - 4); }
        public byte[] Take(int n) { Pos += n; return d.Skip(Pos - n).Take(n).ToArray(); }
        public string Chars(int n) => Encoding.Unicode.GetString(Take(n * 2));

        long Int(int n)
        {
            long v = 0;
            var b = Take(n);
            for (int i = 0; i < n; i++) v |= (long)b[i] << (8 * i);
            return v;
        }

        /// <summary>One parameter value: TYPE_INFO followed by the data.</summary>
        public object Value()
        {
            byte type = U8();
            switch (type)
            {
                case 0x30: return U8();
                case 0x34: return (short)U16();
                case 0x38: return I32();
                case 0x7F: return Int(8);
                case 0x32: return U8() != 0;
                case 0x3E: return BitConverter.ToDouble(Take(8), 0);
                case 0x26: case 0x68: case 0x6D: case 0x6E: case 0x6F: case 0x24:
                {
                    U8();
                    int len = U8();
                    if (len == 0) return null;
                    if (type == 0x68) return U8() != 0;
                    if (type == 0x24) return new Guid(Take(16));
                    if (type == 0x6D) return len == 4 ? BitConverter.ToSingle(Take(4), 0) : BitConverter.ToDouble(Take(8), 0);
                    if (type == 0x6E) return len == 4 ? I32() / 10000m : ((long)I32() << 32 | (uint)I32()) / 10000m;
                    if (type == 0x6F)
                        return len == 4 ? new DateTime(1900, 1, 1).AddDays(U16()).AddMinutes(U16())
                            : new DateTime(1900, 1, 1).AddDays(I32()).AddMilliseconds(Math.Round((uint)I32() / 0.3));
                    long v = Int(len);
                    return len == 1 ? (byte)v : len == 2 ? (short)v : len == 4 ? (int)v : (object)v;
                }
                case 0x6A: case 0x6C:
                {
                    U8();
                    byte scale = (byte)(Take(2)[1]);
                    int len = U8();
                    if (len == 0) return null;
                    bool positive = U8() == 1;
                    var b = Take(len - 1).Concat(new byte[16]).ToArray();
                    var m = new decimal(BitConverter.ToInt32(b, 0), BitConverter.ToInt32(b, 4), BitConverter.ToInt32(b, 8), !positive, scale);
                    return m;
                }
                case 0x28: return U8() == 0 ? null : (object)DateTime.MinValue.AddDays(Int(3));
                case 0x29: case 0x2A: case 0x2B:
                {
                    int scale = U8(), len = U8();
                    if (len == 0) return null;
                    int timeLen = len - (type == 0x29 ? 0 : type == 0x2A ? 3 : 5);
                    long ticks = Int(timeLen);
                    for (int i = scale; i < 7; i++) ticks *= 10;
                    if (type == 0x29) return new TimeSpan(ticks);
                    var dt = DateTime.MinValue.AddDays(Int(3)).AddTicks(ticks);
                    if (type == 0x2A) return dt;
                    var offset = TimeSpan.FromMinutes((short)U16());
                    return new DateTimeOffset(dt + offset, offset);
                }
                case 0xE7: case 0xEF: case 0xA7: case 0xAF: case 0xA5: case 0xAD:
                {
                    ushort max = U16();
                    bool chars = type != 0xA5 && type != 0xAD;
                    if (chars) Take(5);
                    byte[] data;
                    if (max == 0xFFFF)
                    {
                        long total = Int(8);
                        if (total == -1) return null;
                        var ms = new MemoryStream();
                        for (int n; (n = I32()) != 0;) ms.Write(Take(n));
                        data = ms.ToArray();
                    }
                    else
                    {
                        ushort len = U16();
                        if (len == 0xFFFF) return null;
                        data = Take(len);
                    }
                    return !chars ? data : type == 0xE7 || type == 0xEF ? Encoding.Unicode.GetString(data) : Encoding.Latin1.GetString(data);
                }
                case 0x63: case 0x23: case 0x22:
                {
                    I32();
                    if (type != 0x22) Take(5);
                    int len = I32();
                    if (len == -1) return null;
                    var data = Take(len);
                    return type == 0x22 ? data : type == 0x63 ? Encoding.Unicode.GetString(data) : (object)Encoding.Latin1.GetString(data);
                }
                // Types without a case, such as sql_variant or table-valued parameters, end as
                // error 8016, though SQL Server accepts them.
                default: throw new NotSupportedException($"parameter type 0x{type:X2}");
            }
        }
    }
}
