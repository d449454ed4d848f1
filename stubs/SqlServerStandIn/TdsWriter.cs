// Stand-in for SQL Server's TDS token stream (protocol 7.4): the tokens a server sends back
// (LOGINACK, ENVCHANGE, COLMETADATA, ROW, DONE/DONEPROC/DONEINPROC, RETURNSTATUS, ERROR) and
// the value encodings of the column types the stand-in returns.
using System;
using System.IO;
using System.Text;

namespace SqlServerStandIn
{
    sealed class TdsWriter
    {
        public const ushort DoneFinal = 0x00, DoneMore = 0x01, DoneError = 0x02, DoneCount = 0x10, DoneAttn = 0x20;
        public const byte TokDone = 0xFD, TokDoneProc = 0xFE, TokDoneInProc = 0xFF;
        /// <summary>SQL_Latin1_General_CP1_CI_AS: LCID 0x0409, case-insensitive flags, sort id 52 (code page 1252).</summary>
        public static readonly byte[] Collation = { 0x09, 0x04, 0xD0, 0x00, 0x34 };

        readonly MemoryStream ms = new MemoryStream();

        public byte[] ToArray() => ms.ToArray();
        public int Length => (int)ms.Length;

        public void Byte(byte b) => ms.WriteByte(b);
        public void Bytes(byte[] b) => ms.Write(b, 0, b.Length);
        public void UShort(int v) { Byte((byte)v); Byte((byte)(v >> 8)); }
        public void Int(int v) => Bytes(BitConverter.GetBytes(v));
        public void UInt(uint v) => Bytes(BitConverter.GetBytes(v));
        public void Long(long v) => Bytes(BitConverter.GetBytes(v));

        /// <summary>B_VARCHAR: one-byte character count and UTF-16 text.</summary>
        public void BVarChar(string s) { s = s ?? ""; Byte((byte)s.Length); Bytes(Encoding.Unicode.GetBytes(s)); }
        /// <summary>US_VARCHAR: two-byte character count and UTF-16 text.</summary>
        public void UsVarChar(string s) { s = s ?? ""; UShort(s.Length); Bytes(Encoding.Unicode.GetBytes(s)); }

        /// <summary>ENVCHANGE with two B_VARCHAR values (database, language, packet size).</summary>
        public void EnvChange(byte type, string newValue, string oldValue)
        {
            var body = new TdsWriter();
            body.Byte(type); body.BVarChar(newValue); body.BVarChar(oldValue);
            Byte(0xE3); UShort(body.Length); Bytes(body.ToArray());
        }

        /// <summary>ENVCHANGE with two B_VARBYTE values (collation, reset-connection ack).</summary>
        public void EnvChangeBytes(byte type, byte[] newValue, byte[] oldValue)
        {
            Byte(0xE3); UShort(1 + 1 + newValue.Length + 1 + oldValue.Length);
            Byte(type); Byte((byte)newValue.Length); Bytes(newValue); Byte((byte)oldValue.Length); Bytes(oldValue);
        }

        public void LoginAck(string progName, byte major, byte minor, ushort build)
        {
            var body = new TdsWriter();
            body.Byte(1);                                        // SQL_TSQL interface
            body.Bytes(new byte[] { 0x74, 0x00, 0x00, 0x04 });   // TDS 7.4
            body.BVarChar(progName);
            body.Byte(major); body.Byte(minor); body.Byte((byte)(build >> 8)); body.Byte((byte)build);
            Byte(0xAD); UShort(body.Length); Bytes(body.ToArray());
        }

        /// <summary>ERROR (0xAA) or INFO (0xAB) message.</summary>
        public void Message(bool error, int number, byte state, byte cls, string text, string server, string proc = "", int line = 1)
        {
            // By default the procedure name is empty and the line number is 1 for every message,
            // where SQL Server reports the procedure and line that raised it.
            var body = new TdsWriter();
            body.Int(number); body.Byte(state); body.Byte(cls);
            body.UsVarChar(text); body.BVarChar(server); body.BVarChar(proc); body.Int(line);
            Byte(error ? (byte)0xAA : (byte)0xAB); UShort(body.Length); Bytes(body.ToArray());
        }

        public void Done(byte token, ushort status, ushort curCmd, long count)
        {
            Byte(token); UShort(status); UShort(curCmd); Long(count < 0 ? 0 : count);
        }

        public void ReturnStatus(int value) { Byte(0x79); Int(value); }

        public void ColMetaData(ResultSet rs)
        {
            Byte(0x81);
            UShort(rs.Columns.Count);
            // Every NVarChar column is described as nvarchar(max), every VarBinary as
            // varbinary(max), and all columns as nullable. SQL Server reports each column's
            // declared length and nullability.
            foreach (var c in rs.Columns)
            {
                UInt(0);                 // user type
                UShort(0x0001 | 0x0008); // nullable, updateability unknown
                switch (c.Type)
                {
                    case ColType.Int: Byte(0x26); Byte(4); break;
                    case ColType.BigInt: Byte(0x26); Byte(8); break;
                    case ColType.SmallInt: Byte(0x26); Byte(2); break;
                    case ColType.TinyInt: Byte(0x26); Byte(1); break;
                    case ColType.Bit: Byte(0x68); Byte(1); break;
                    case ColType.Float: Byte(0x6D); Byte(8); break;
                    case ColType.Money: Byte(0x6E); Byte(8); break;
                    case ColType.Guid: Byte(0x24); Byte(16); break;
                    case ColType.DateTime: Byte(0x6F); Byte(8); break;
                    case ColType.NVarChar: Byte(0xE7); UShort(0xFFFF); Bytes(Collation); break;   // nvarchar(max)
                    case ColType.VarBinary: Byte(0xA5); UShort(0xFFFF); break;                      // varbinary(max)
                }
                BVarChar(c.Name);
            }
        }

        public void Row(ResultSet rs, object[] row)
        {
            Byte(0xD1);
            for (int i = 0; i < row.Length; i++) Value(rs.Columns[i].Type, row[i]);
        }

        static readonly DateTime SqlEpoch = new DateTime(1900, 1, 1);

        void Value(ColType t, object v)
        {
            var inv = System.Globalization.CultureInfo.InvariantCulture;
            if (v == null)
            {
                if (t == ColType.NVarChar || t == ColType.VarBinary) Long(-1);   // PLP null
                else Byte(0);
                return;
            }
            switch (t)
            {
                case ColType.Int: Byte(4); Int(Convert.ToInt32(v, inv)); break;
                case ColType.BigInt: Byte(8); Long(Convert.ToInt64(v, inv)); break;
                case ColType.SmallInt: Byte(2); UShort(Convert.ToInt16(v, inv)); break;
                case ColType.TinyInt: Byte(1); Byte(Convert.ToByte(v, inv)); break;
                case ColType.Bit: Byte(1); Byte(v is string s ? (bool.Parse(s) ? (byte)1 : (byte)0) : Convert.ToInt64(v, inv) != 0 ? (byte)1 : (byte)0); break;
                case ColType.Float: Byte(8); Bytes(BitConverter.GetBytes(Convert.ToDouble(v, inv))); break;
                case ColType.Money:
                    long m = (long)Math.Round(Convert.ToDecimal(v, inv) * 10000m);
                    Byte(8); Int((int)(m >> 32)); UInt((uint)(m & 0xFFFFFFFF));
                    break;
                case ColType.Guid:
                    Byte(16); Bytes(v is byte[] gb && gb.Length == 16 ? gb : Guid.Parse(Convert.ToString(v, inv)).ToByteArray());
                    break;
                case ColType.DateTime:
                    var dt = v is string ds ? DateTime.Parse(ds, inv) : Convert.ToDateTime(v, inv);
                    int days = (int)(dt.Date - SqlEpoch).TotalDays;
                    uint ticks = (uint)Math.Round((dt - dt.Date).TotalMilliseconds * 0.3);
                    Byte(8); Int(days); UInt(ticks);
                    break;
                case ColType.NVarChar:
                    Plp(Encoding.Unicode.GetBytes(v is double d ? d.ToString("R", inv) : Convert.ToString(v, inv)));
                    break;
                case ColType.VarBinary:
                    Plp(v as byte[] ?? Encoding.UTF8.GetBytes(Convert.ToString(v, inv)));
                    break;
            }
        }

        /// <summary>Partially length-prefixed value: total length, one chunk, terminator.</summary>
        void Plp(byte[] data)
        {
            Long(data.Length);
            if (data.Length > 0) { Int(data.Length); Bytes(data); }
            Int(0);
        }
    }
}
