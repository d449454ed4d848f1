// Stand-in for SQL Server's network side of one client connection (TDS 7.4 over TCP, no
// encryption): PRELOGIN, LOGIN7 (the database file from AttachDbFilename or Initial Catalog),
// SQL batches, RPC calls (sp_executesql with parameters, or a procedure by name) and attention.
using System;
using System.Collections.Generic;
using System.IO;
using System.Net.Sockets;
using System.Numerics;
using System.Text;

namespace SqlServerStandIn
{
    sealed class TdsSession
    {
        const byte PktBatch = 1, PktRpc = 3, PktReply = 4, PktAttention = 6, PktTransMgr = 14, PktLogin7 = 16, PktPrelogin = 18;
        const int PacketSize = 4096;
        const string ServerName = "SqlServerStandIn";

        readonly TcpClient client;
        readonly Stream stream;
        readonly Options options;
        Database db;
        byte packetId;

        public TdsSession(TcpClient client, Options options)
        {
            this.client = client;
            this.options = options;
            stream = client.GetStream();
        }

        public void Run()
        {
            try
            {
                while (true)
                {
                    var msg = ReadMessage(out byte type, out byte status);
                    if (msg == null) break;
                    if ((status & 0x18) != 0 && db != null) db.Reset();   // RESETCONNECTION(SKIPTRAN): pooled connection reused
                    var w = new TdsWriter();
                    if ((status & 0x18) != 0 && db != null) w.EnvChangeBytes(18, new byte[0], new byte[0]);
                    switch (type)
                    {
                        case PktPrelogin: Prelogin(w); break;
                        case PktLogin7: Login(msg, w); break;
                        case PktBatch: Batch(msg, w); break;
                        case PktRpc: Rpc(msg, w); break;
                        // SQL Server answers attention by cancelling the running request. Here the
                        // session handles one request at a time, so the earlier request has
                        // already replied in full before the attention packet is read. Only the
                        // DONE with the attention bit goes back.
                        case PktAttention: w.Done(TdsWriter.TokDone, TdsWriter.DoneAttn, 0, 0); break;
                        case PktTransMgr:
                            // Real SQL Server serves transaction manager requests, which SqlClient
                            // sends for BeginTransaction. In this stub each such request gets
                            // error 50000 and a DONE carrying the error bit.
                            Error(w, new SqlError(50000, "Transaction manager requests are not supported by the stand-in; use BEGIN/COMMIT TRANSACTION statements."));
                            w.Done(TdsWriter.TokDone, TdsWriter.DoneError, 0, 0);
                            break;
                        default: return;
                    }
                    Send(w.ToArray());
                    if (type == PktLogin7 && db == null) return;
                }
            }
            catch (IOException) { }
            catch (SocketException) { }
            catch (Exception e) { Console.Error.WriteLine("session ended: " + e); }
            finally
            {
                db?.Dispose();
                client.Close();
            }
        }

        byte[] ReadMessage(out byte type, out byte status)
        {
            type = 0; status = 0;
            var body = new MemoryStream();
            bool first = true;
            var header = new byte[8];
            while (true)
            {
                if (!ReadExactly(header, 8)) return null;
                if (first) { type = header[0]; status = header[1]; first = false; }
                int len = (header[2] << 8) | header[3];
                var data = new byte[len - 8];
                if (!ReadExactly(data, data.Length)) return null;
                body.Write(data, 0, data.Length);
                if ((header[1] & 0x01) != 0) return body.ToArray();
            }
        }

        bool ReadExactly(byte[] buf, int count)
        {
            int got = 0;
            while (got < count)
            {
                int n = stream.Read(buf, got, count - got);
                if (n <= 0) return false;
                got += n;
            }
            return true;
        }

        void Send(byte[] tokens)
        {
            int max = PacketSize - 8, off = 0;
            do
            {
                int n = Math.Min(max, tokens.Length - off);
                bool last = off + n >= tokens.Length;
                var pkt = new byte[n + 8];
                pkt[0] = PktReply; pkt[1] = (byte)(last ? 1 : 0);
                pkt[2] = (byte)((n + 8) >> 8); pkt[3] = (byte)(n + 8);
                // Every reply packet of every session carries SPID 51 in this stub, whereas SQL
                // Server puts the connection's own session id here.
                pkt[4] = 0; pkt[5] = 51;   // SPID
                pkt[6] = ++packetId; pkt[7] = 0;
                Buffer.BlockCopy(tokens, off, pkt, 8, n);
                stream.Write(pkt, 0, pkt.Length);
                off += n;
            } while (off < tokens.Length);
            stream.Flush();
        }

        /// <summary>PRELOGIN reply: version 11.0.2100, encryption not supported, no instance, no MARS.</summary>
        void Prelogin(TdsWriter w)
        {
            var opts = new List<KeyValuePair<byte, byte[]>>
            {
                new KeyValuePair<byte, byte[]>(0, new byte[] { 11, 0, 0x08, 0x34, 0, 0 }),
                new KeyValuePair<byte, byte[]>(1, new byte[] { 2 }),
                new KeyValuePair<byte, byte[]>(2, new byte[] { 0 }),
                new KeyValuePair<byte, byte[]>(4, new byte[] { 0 }),
            };
            int offset = opts.Count * 5 + 1;
            foreach (var o in opts)
            {
                w.Byte(o.Key); w.Byte((byte)(offset >> 8)); w.Byte((byte)offset);
                w.Byte((byte)(o.Value.Length >> 8)); w.Byte((byte)o.Value.Length);
                offset += o.Value.Length;
            }
            w.Byte(0xFF);
            foreach (var o in opts) w.Bytes(o.Value);
        }

        static string LoginString(byte[] b, int at)
        {
            int off = b[at] | (b[at + 1] << 8), len = b[at + 2] | (b[at + 3] << 8);
            return len == 0 ? "" : Encoding.Unicode.GetString(b, off, len * 2);
        }

        void Login(byte[] b, TdsWriter w)
        {
            // The password field is never read. Any user name logs in as long as the database file
            // attaches, unlike SQL Server, which checks the credentials.
            string user = LoginString(b, 40), app = LoginString(b, 48), database = LoginString(b, 68), attach = LoginString(b, 82);
            // Initial Catalog is turned into a file name by adding .mdf, so Shop becomes Shop.mdf.
            // SQL Server instead looks the name up among its databases.
            string file = attach.Length > 0 ? attach : database.Length > 0 ? database + ".mdf" : null;
            if (file == null)
            {
                Error(w, new SqlError(4060, "Cannot open database: the stand-in needs AttachDbFilename or Initial Catalog in the connection string.", 11));
                w.Done(TdsWriter.TokDone, TdsWriter.DoneError, 0, 0);
                return;
            }
            try
            {
                db = Database.Attach(file, options.DataDir, options.InitScript);
            }
            catch (SqlError e)
            {
                Error(w, e);
                Error(w, new SqlError(18456, "Login failed for user '" + user + "'.", 14));
                w.Done(TdsWriter.TokDone, TdsWriter.DoneError, 0, 0);
                return;
            }
            if (options.Verbose) Console.Error.WriteLine("login: user '" + user + "', app '" + app + "', database " + db.FilePath);
            w.EnvChange(1, db.Name, "master");
            w.Message(false, 5701, 2, 0, "Changed database context to '" + db.Name + "'.", ServerName);
            w.EnvChangeBytes(7, TdsWriter.Collation, new byte[0]);
            w.EnvChange(2, "us_english", "");
            w.EnvChange(4, PacketSize.ToString(), PacketSize.ToString());
            // The acknowledged version is fixed at 11.0.2100 to match the PRELOGIN reply, whereas
            // SQL Server reports its own build.
            w.LoginAck(ServerName, 11, 0, 2100);
            w.Done(TdsWriter.TokDone, TdsWriter.DoneFinal, 0, 0);
        }

        void Error(TdsWriter w, SqlError e)
        {
            if (options.Verbose) Console.Error.WriteLine("  error " + e.Number + ": " + e.Message);
            w.Message(true, e.Number, 1, e.Class, e.Message, ServerName);
        }

        /// <summary>Skips ALL_HEADERS (transaction descriptor and the like) at the start of a request.</summary>
        static int SkipAllHeaders(byte[] b)
        {
            if (b.Length < 4) return 0;
            int total = BitConverter.ToInt32(b, 0);
            return total >= 4 && total <= b.Length ? total : 0;
        }

        void Batch(byte[] b, TdsWriter w)
        {
            int p = SkipAllHeaders(b);
            string sql = Encoding.Unicode.GetString(b, p, b.Length - p);
            if (options.Verbose) Console.Error.WriteLine("batch: " + sql);
            var results = db.ExecuteBatch(sql, new Dictionary<string, object>(), out var err);
            WriteResults(w, results, TdsWriter.TokDone, err == null);
            if (err != null)
            {
                Error(w, err);
                w.Done(TdsWriter.TokDone, TdsWriter.DoneError, 0, 0);
            }
            else if (results.Count == 0) w.Done(TdsWriter.TokDone, TdsWriter.DoneFinal, 0, 0);
        }

        /// <summary>Each statement's rows and DONE token; the last DONE of a batch ends the reply unless told otherwise.</summary>
        void WriteResults(TdsWriter w, List<StatementResult> results, byte doneToken, bool lastEnds)
        {
            for (int i = 0; i < results.Count; i++)
            {
                var r = results[i];
                if (r.Rows != null)
                {
                    w.ColMetaData(r.Rows);
                    foreach (var row in r.Rows.Rows) w.Row(r.Rows, row);
                }
                ushort status = (lastEnds && i == results.Count - 1) ? TdsWriter.DoneFinal : TdsWriter.DoneMore;
                if (r.Count >= 0 && !db.NoCount) status |= TdsWriter.DoneCount;
                w.Done(doneToken, status, r.CurCmd, r.Count);
            }
        }

        void Rpc(byte[] b, TdsWriter w)
        {
            var rd = new TdsReader(b, SkipAllHeaders(b));
            while (!rd.End)
            {
                string name = null;
                int nameLen = rd.UShort();
                int procId = 0;
                if (nameLen == 0xFFFF) procId = rd.UShort();
                else name = rd.Unicode(nameLen);
                rd.UShort();   // option flags
                var prms = new List<KeyValuePair<string, object>>();
                while (!rd.End && !rd.AtBatchSeparator)
                {
                    string pname = rd.Unicode(rd.Byte());
                    // By-reference (output) flags are skipped, so no RETURNVALUE token is ever
                    // sent. SQL Server returns the values of output parameters after the procedure
                    // ends.
                    rd.Byte();   // status flags (by-ref, default)
                    prms.Add(new KeyValuePair<string, object>(pname.Length > 0 ? pname : null, rd.TypedValue()));
                }
                bool last = rd.End;
                if (!rd.End) rd.Byte();
                RunRpc(w, procId, name, prms, last);
            }
        }

        void RunRpc(TdsWriter w, int procId, string name, List<KeyValuePair<string, object>> prms, bool last)
        {
            ushort final = last ? TdsWriter.DoneFinal : TdsWriter.DoneMore;
            // Of the procedures sent by numeric id, only 10 (sp_executesql) is served. SQL Server
            // also accepts others by id, such as sp_prepare and sp_execute; here any other id ends
            // in error 2812.
            bool execSql = procId == 10 || (name != null && TSql.Eq(TSql.NameParts(name).Count > 0 ? TSql.NameParts(name)[TSql.NameParts(name).Count - 1] : "", "sp_executesql"));
            List<StatementResult> results;
            SqlError err = null;
            if (execSql)
            {
                string sql = prms.Count > 0 ? Convert.ToString(prms[0].Value) : "";
                var values = new Dictionary<string, object>();
                // Starting at index 2 skips the SQL text and the parameter declaration string.
                // Declared types are therefore never applied to the values, whereas SQL Server
                // converts each value to its declared type.
                for (int i = 2; i < prms.Count; i++)
                    if (prms[i].Key != null) values[prms[i].Key.ToLowerInvariant()] = prms[i].Value;
                if (options.Verbose) Console.Error.WriteLine("rpc sp_executesql: " + sql + "  [" + string.Join(", ", Describe(prms, 2)) + "]");
                results = db.ExecuteBatch(sql, values, out err);
            }
            else if (name != null)
            {
                if (options.Verbose) Console.Error.WriteLine("rpc " + name + " [" + string.Join(", ", Describe(prms, 0)) + "]");
                results = new List<StatementResult>();
                try { results.Add(db.CallProcedure(name, prms)); }
                catch (SqlError e) { err = e; }
            }
            else
            {
                results = new List<StatementResult>();
                err = new SqlError(2812, "Could not find stored procedure with id " + procId + ".");
            }
            WriteResults(w, results, TdsWriter.TokDoneInProc, false);
            if (err != null)
            {
                Error(w, err);
                w.ReturnStatus(-6);
                w.Done(TdsWriter.TokDoneProc, (ushort)(final | TdsWriter.DoneError), 0xE0, 0);
                return;
            }
            w.ReturnStatus(0);
            w.Done(TdsWriter.TokDoneProc, final, 0xE0, 0);
        }

        static IEnumerable<string> Describe(List<KeyValuePair<string, object>> prms, int from)
        {
            for (int i = from; i < prms.Count; i++)
                yield return prms[i].Key + "=" + (prms[i].Value == null ? "NULL" : prms[i].Value.GetType().Name + ":" + prms[i].Value);
        }
    }

    /// <summary>Reads the parameter values of an RPC request (TYPE_INFO followed by the value).</summary>
    sealed class TdsReader
    {
        readonly byte[] b;
        int p;
        public TdsReader(byte[] b, int start) { this.b = b; p = start; }
        public bool End => p >= b.Length;
        public bool AtBatchSeparator => b[p] == 0x80 || b[p] == 0xFF || b[p] == 0xFE;

        public byte Byte() => b[p++];
        public int UShort() { int v = b[p] | (b[p + 1] << 8); p += 2; return v; }
        public int Int() { int v = BitConverter.ToInt32(b, p); p += 4; return v; }
        public uint UInt() { uint v = BitConverter.ToUInt32(b, p); p += 4; return v; }
        public long Long() { long v = BitConverter.ToInt64(b, p); p += 8; return v; }
        public byte[] Take(int n) { var r = new byte[n]; Buffer.BlockCopy(b, p, r, 0, n); p += n; return r; }
        public string Unicode(int chars) { var s = Encoding.Unicode.GetString(b, p, chars * 2); p += chars * 2; return s; }

        static readonly DateTime SqlEpoch = new DateTime(1900, 1, 1);

        static Encoding Ansi()
        {
            try { return Encoding.GetEncoding(1252); } catch { return Encoding.GetEncoding(28591); }
        }

        public object TypedValue()
        {
            byte t = Byte();
            switch (t)
            {
                case 0x1F: return null;                                    // NULLTYPE
                case 0x30: return Byte();                                  // INT1
                case 0x32: return Byte() != 0;                             // BIT
                case 0x34: return (short)UShort();                         // INT2
                case 0x38: return Int();                                   // INT4
                case 0x7F: return Long();                                  // INT8
                case 0x3B: { var v = BitConverter.ToSingle(b, p); p += 4; return v; }
                case 0x3E: { var v = BitConverter.ToDouble(b, p); p += 8; return v; }
                case 0x3C: return Money(8);
                case 0x7A: return Money(4);
                case 0x3D: return DateTimeValue(8);
                case 0x3A: return DateTimeValue(4);
                case 0x24: case 0x26: case 0x68: case 0x6D: case 0x6E: case 0x6F:
                    {
                        Byte();   // max length
                        int len = Byte();
                        if (len == 0) return null;
                        switch (t)
                        {
                            case 0x24: return new Guid(Take(16));
                            case 0x26: return len == 1 ? (object)Byte() : len == 2 ? (short)UShort() : len == 4 ? (object)Int() : Long();
                            case 0x68: return Byte() != 0;
                            case 0x6D: if (len == 4) { var f = BitConverter.ToSingle(b, p); p += 4; return f; } else { var d = BitConverter.ToDouble(b, p); p += 8; return d; }
                            case 0x6E: return Money(len);
                            default: return DateTimeValue(len);
                        }
                    }
                case 0x6A: case 0x6C:                                      // DECIMALN, NUMERICN
                    {
                        Byte(); Byte(); int scale = Byte();
                        int len = Byte();
                        if (len == 0) return null;
                        bool positive = Byte() == 1;
                        var mag = new BigInteger(Concat(Take(len - 1), new byte[] { 0 }));
                        decimal v = (decimal)mag / (decimal)BigInteger.Pow(10, scale);
                        return positive ? v : -v;
                    }
                case 0x28:                                                 // DATEN
                    {
                        int len = Byte();
                        return len == 0 ? null : (object)DateFromDays(Take(3));
                    }
                case 0x29: case 0x2A: case 0x2B:                           // TIMEN, DATETIME2N, DATETIMEOFFSETN
                    {
                        int scale = Byte();
                        int len = Byte();
                        if (len == 0) return null;
                        int timeLen = scale <= 2 ? 3 : scale <= 4 ? 4 : 5;
                        var tb = Take(timeLen);
                        long units = 0;
                        for (int i = timeLen - 1; i >= 0; i--) units = (units << 8) | tb[i];
                        var time = TimeSpan.FromTicks(units * (long)Math.Pow(10, 7 - scale));
                        if (t == 0x29) return time;
                        var dt = DateFromDays(Take(3)) + time;
                        if (t == 0x2A) return dt;
                        short offset = (short)UShort();
                        return new DateTimeOffset(dt.AddMinutes(offset), TimeSpan.FromMinutes(offset));
                    }
                case 0xA5: case 0xAD: case 0xA7: case 0xAF: case 0xE7: case 0xEF:
                    {
                        int max = UShort();
                        bool chars = t == 0xA7 || t == 0xAF || t == 0xE7 || t == 0xEF;
                        // The collation is read past and ignored. Non-Unicode text is always
                        // decoded as code page 1252 (or Latin-1 where 1252 is unavailable),
                        // whereas SQL Server decodes by the collation sent with the value.
                        if (chars) Take(5);   // collation
                        byte[] data;
                        if (max == 0xFFFF) data = Plp();
                        else { int len = UShort(); data = len == 0xFFFF ? null : Take(len); }
                        if (data == null) return null;
                        if (!chars) return data;
                        return (t == 0xE7 || t == 0xEF ? Encoding.Unicode : Ansi()).GetString(data);
                    }
                case 0x22: case 0x23: case 0x63:                           // IMAGE, TEXT, NTEXT
                    {
                        UInt();
                        if (t != 0x22) Take(5);
                        uint len = UInt();
                        if (len == 0xFFFFFFFF) return null;
                        var data = Take((int)len);
                        return t == 0x22 ? (object)data : (t == 0x63 ? Encoding.Unicode : Ansi()).GetString(data);
                    }
                case 0xF1:                                                 // XML
                    {
                        if (Byte() != 0) throw new SqlError(50000, "Typed XML parameters are not supported by the stand-in.");
                        var data = Plp();
                        return data == null ? null : Encoding.Unicode.GetString(data);
                    }
                default:
                    throw new SqlError(50000, "Parameter type 0x" + t.ToString("X2") + " is not supported by the stand-in.");
            }
        }

        static byte[] Concat(byte[] a, byte[] c)
        {
            var r = new byte[a.Length + c.Length];
            Buffer.BlockCopy(a, 0, r, 0, a.Length); Buffer.BlockCopy(c, 0, r, a.Length, c.Length);
            return r;
        }

        decimal Money(int len)
        {
            if (len == 4) return Int() / 10000m;
            long hi = Int(); uint lo = UInt();
            return ((hi << 32) | lo) / 10000m;
        }

        DateTime DateTimeValue(int len)
        {
            if (len == 4) { int days = UShort(), minutes = UShort(); return SqlEpoch.AddDays(days).AddMinutes(minutes); }
            int d = Int(); uint ticks = UInt();
            return SqlEpoch.AddDays(d).AddMilliseconds(Math.Round(ticks * 10 / 3.0));
        }

        static DateTime DateFromDays(byte[] three) => new DateTime(1, 1, 1).AddDays(three[0] | (three[1] << 8) | (three[2] << 16));

        byte[] Plp()
        {
            ulong total = (ulong)Long();
            if (total == ulong.MaxValue) return null;
            var ms = new MemoryStream();
            while (true)
            {
                int chunk = (int)UInt();
                if (chunk == 0) break;
                ms.Write(b, p, chunk); p += chunk;
            }
            return ms.ToArray();
        }
    }
}
