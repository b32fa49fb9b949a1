// Stand-in for Microsoft SQL Server, which can't be had here: a small TDS 7.4 endpoint on 127.0.0.1
// that System.Data.SqlClient talks to as to SQL Server, running each request on PostgreSQL.
//   PRELOGIN: answered without encryption. LOGIN7: opens a PostgreSQL connection with the login's
//   user, password and Initial Catalog, so PostgreSQL checks them.
//   SQL batches and RPCs (sp_executesql with typed parameters, output ones included; a named
//   procedure runs as the PostgreSQL function of that name) run through TSql.Translate; result
//   sets, row counts, output values and errors go back as TDS tokens.
//   Transaction manager requests (begin, commit, rollback) map to PostgreSQL transactions.
// Start: dotnet SqlServerStandIn.dll --port 14330 [--pg-host 127.0.0.1] [--pg-port 5432]
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Net;
using System.Net.Sockets;
using System.Text;
using System.Threading;
using Npgsql;
using NpgsqlTypes;

namespace SqlServerStandIn
{
    public static class Program
    {
        public static void Main(string[] args)
        {
            int port = 14330;
            string pgHost = "127.0.0.1", pgPort = "5432", run = null, database = "odvjetnik", user = "lds", password = "lds";
            for (int i = 0; i + 1 < args.Length; i += 2)
            {
                if (args[i] == "--port") port = int.Parse(args[i + 1]);
                if (args[i] == "--pg-host") pgHost = args[i + 1];
                if (args[i] == "--pg-port") pgPort = args[i + 1];
                if (args[i] == "--run") run = args[i + 1];
                if (args[i] == "--database") database = args[i + 1];
                if (args[i] == "--user") user = args[i + 1];
                if (args[i] == "--password") password = args[i + 1];
            }
            if (run != null)
            {
                // Runs a T-SQL file as one batch, as sqlcmd would on SQL Server.
                using var db = new NpgsqlConnection($"Host={pgHost};Port={pgPort};Username={user};Password={password};Database={database};Pooling=false");
                db.Open();
                using var command = new NpgsqlCommand(TSql.Translate(File.ReadAllText(run), out _, out _), db);
                command.ExecuteNonQuery();
                return;
            }
            var listener = new TcpListener(IPAddress.Loopback, port);
            listener.Start();
            Console.WriteLine("SQL Server stand-in on 127.0.0.1," + port + " over PostgreSQL at " + pgHost + ":" + pgPort);
            while (true)
            {
                var client = listener.AcceptTcpClient();
                new Thread(() => new Session(client, pgHost, pgPort).Run()) { IsBackground = true }.Start();
            }
        }
    }

    internal class Session
    {
        private const byte Batch = 1, Rpc = 3, Attention = 6, TransactionManager = 14, Login7 = 16, PreLogin = 18;
        private const byte GuidN = 0x24, IntN = 0x26, BitN = 0x68, FltN = 0x6D, DateTimeN = 0x6F, NVarChar = 0xE7, VarChar = 0xA7,
            VarBinary = 0xA5, Binary = 0xAD, NChar = 0xEF, Char = 0xAF, Text = 0x23, NText = 0x63, Image = 0x22, DecimalN = 0x6A, NumericN = 0x6C;
        // Croatian_CI_AS: LCID 0x041A, code page 1250, in which the client sends varchar text.
        private static readonly byte[] Collation = { 0x1A, 0x04, 0xD0, 0x00, 0x00 };
        private static readonly Encoding CodePage = CodePagesEncodingProvider.Instance.GetEncoding(1250);

        private readonly TcpClient client;
        private readonly NetworkStream stream;
        private readonly string pgHost, pgPort;
        private NpgsqlConnection db;
        private NpgsqlTransaction transaction;
        private int packetSize = 4096;
        private long transactionId;

        public Session(TcpClient client, string pgHost, string pgPort)
        {
            this.client = client;
            stream = client.GetStream();
            this.pgHost = pgHost;
            this.pgPort = pgPort;
        }

        public void Run()
        {
            try
            {
                while (true)
                {
                    var (type, status, message) = ReadMessage();
                    if (type == 0) break;
                    // When the client asks for a connection reset, only an open transaction is
                    // rolled back here. SQL Server's reset also clears session state such as
                    // temporary tables and SET options.
                    if ((status & 0x08) != 0 && transaction != null) { transaction.Rollback(); transaction = null; }
                    var reply = new Tokens();
                    switch (type)
                    {
                        case PreLogin: SendPreLogin(); continue;
                        case Login7: Login(message, reply); break;
                        case Batch: Run(Encoding.Unicode.GetString(message).Substring(Headers(message) / 2), null, reply, false); break;
                        case Rpc: RunRpc(message, reply); break;
                        case TransactionManager: Transact(message, reply); break;
                        case Attention: reply.Done(0xFD, 0x20, 0, 0); break;
                    }
                    Send(reply.ToArray());
                }
            }
            catch (IOException) { }
            catch (Exception ex) { Console.Error.WriteLine(ex); }
            finally
            {
                db?.Dispose();
                client.Close();
            }
        }

        // ---- framing
        private (byte, byte, byte[]) ReadMessage()
        {
            var body = new MemoryStream();
            byte type = 0, status;
            do
            {
                var header = ReadExactly(8);
                if (header == null) return (0, 0, null);
                type = header[0];
                status = header[1];
                var length = (header[2] << 8) | header[3];
                body.Write(ReadExactly(length - 8));
            } while ((status & 0x01) == 0);
            return (type, status, body.ToArray());
        }

        private byte[] ReadExactly(int count)
        {
            var buffer = new byte[count];
            for (int read = 0; read < count;)
            {
                var n = stream.Read(buffer, read, count - read);
                if (n == 0) return null;
                read += n;
            }
            return buffer;
        }

        private void Send(byte[] data, byte type = 4)
        {
            int max = packetSize - 8, offset = 0;
            byte id = 1;
            do
            {
                var chunk = Math.Min(max, data.Length - offset);
                var last = offset + chunk >= data.Length;
                var packet = new byte[chunk + 8];
                packet[0] = type;
                packet[1] = (byte)(last ? 1 : 0);
                packet[2] = (byte)((chunk + 8) >> 8);
                packet[3] = (byte)(chunk + 8);
                packet[6] = id++;
                Array.Copy(data, offset, packet, 8, chunk);
                stream.Write(packet, 0, packet.Length);
                offset += chunk;
            } while (offset < data.Length);
        }

        private static int Headers(byte[] message) => BitConverter.ToInt32(message, 0);

        // ---- login
        private void SendPreLogin()
        {
            // VERSION, ENCRYPTION (not supported), INSTOPT, MARS, terminator
            var options = new List<(byte, byte[])> { (0, new byte[] { 16, 0, 0, 0, 0, 0 }), (1, new byte[] { 2 }), (2, new byte[] { 0 }), (4, new byte[] { 0 }) };
            var data = new MemoryStream();
            int offset = options.Count * 5 + 1;
            foreach (var (token, value) in options)
            {
                data.Write(new[] { token, (byte)(offset >> 8), (byte)offset, (byte)0, (byte)value.Length });
                offset += value.Length;
            }
            data.WriteByte(0xFF);
            foreach (var (_, value) in options) data.Write(value);
            Send(data.ToArray());
        }

        private void Login(byte[] m, Tokens reply)
        {
            string Field(int at) => Encoding.Unicode.GetString(m, BitConverter.ToUInt16(m, at), BitConverter.ToUInt16(m, at + 2) * 2);
            // The client's packet size is taken with only a floor of 512. SQL Server keeps it
            // within 512 to 32767.
            packetSize = Math.Max(512, BitConverter.ToInt32(m, 8));
            var user = Field(40);
            var passwordBytes = new byte[BitConverter.ToUInt16(m, 46) * 2];
            for (int i = 0; i < passwordBytes.Length; i++)
            {
                var b = m[BitConverter.ToUInt16(m, 44) + i] ^ 0xA5;
                passwordBytes[i] = (byte)(((b & 0x0F) << 4) | (b >> 4));
            }
            var database = Field(68);
            try
            {
                // An empty Initial Catalog opens the PostgreSQL database named after the user. SQL
                // Server falls back to the login's default database instead.
                db = new NpgsqlConnection(new NpgsqlConnectionStringBuilder
                {
                    Host = pgHost, Port = int.Parse(pgPort), Username = user, Password = Encoding.Unicode.GetString(passwordBytes),
                    Database = database == "" ? user : database, Pooling = false
                }.ConnectionString);
                db.Open();
                using (var setup = new NpgsqlCommand(
                    "DO $$ BEGIN IF NOT EXISTS (SELECT 1 FROM pg_operator WHERE oprname = '+' AND oprleft = 'text'::regtype AND oprright = 'text'::regtype) " +
                    "THEN CREATE OPERATOR + (LEFTARG = text, RIGHTARG = text, FUNCTION = textcat); END IF; END $$", db))
                    setup.ExecuteNonQuery();
            }
            catch (Exception ex)
            {
                db = null;
                // Number 18456 and severity 14 match SQL Server's login failure. Here the
                // PostgreSQL reason is appended to the message, which SQL Server leaves out of
                // what the client sees.
                reply.Error(18456, 14, "Login failed for user '" + user + "'. " + ex.Message);
                reply.Done(0xFD, 0x02, 0, 0);
                return;
            }
            reply.EnvChange(1, reply.BVarChar(database), reply.BVarChar(""));
            reply.EnvChange(7, new[] { (byte)Collation.Length }.Concat(Collation).ToArray(), new byte[] { 0 });
            reply.EnvChange(4, reply.BVarChar(packetSize.ToString()), reply.BVarChar(packetSize.ToString()));
            var name = reply.BVarChar("SQL Server stand-in");
            var ack = new MemoryStream();
            ack.WriteByte(1);
            ack.Write(new byte[] { 0x74, 0, 0, 4 });
            ack.Write(name);
            ack.Write(new byte[] { 16, 0, 0, 0 });
            reply.Token(0xAD, ack.ToArray());
            reply.Done(0xFD, 0, 0, 0);
        }

        // ---- transactions
        private void Transact(byte[] m, Tokens reply)
        {
            // Only begin (5), commit (7) and rollback (8) act here. The isolation level and name
            // in a begin request are not read, and other requests such as a savepoint (9) get a
            // bare DONE, where SQL Server carries them out.
            var request = BitConverter.ToUInt16(m, Headers(m));
            var descriptor = BitConverter.GetBytes(transactionId);
            switch (request)
            {
                case 5:
                    transaction = db.BeginTransaction();
                    descriptor = BitConverter.GetBytes(++transactionId);
                    reply.EnvChange(8, new byte[] { 8 }.Concat(descriptor).ToArray(), new byte[] { 0 });
                    break;
                case 7:
                case 8:
                    if (request == 7) transaction?.Commit(); else transaction?.Rollback();
                    transaction = null;
                    reply.EnvChange((byte)(request == 7 ? 9 : 10), new byte[] { 0 }, new byte[] { 8 }.Concat(descriptor).ToArray());
                    break;
            }
            reply.Done(0xFD, 0, 0, 0);
        }

        // ---- RPC
        private class Param
        {
            public string Name;
            public byte Status, Type;
            public byte[] TypeInfo;
            public int MaxLength;
            public object Value;
            public int Ordinal;
        }

        private void RunRpc(byte[] m, Tokens reply)
        {
            var r = new Reader(m, Headers(m));
            var nameLength = r.UInt16();
            // Of the numbered procedure ids only 10, sp_executesql, is known here. Others such as
            // sp_prepare or sp_execute get the name ? instead of being run as SQL Server runs
            // them.
            string proc = nameLength == 0xFFFF ? (r.UInt16() == 10 ? "sp_executesql" : "?") : r.Unicode(nameLength);
            r.UInt16();
            var ps = new List<Param>();
            // The rest of the message is read as the parameters of one call. SQL Server also
            // accepts several RPCs in one message, separated by a batch flag byte.
            while (r.More)
            {
                var p = new Param { Name = r.Unicode(r.Byte()), Status = r.Byte(), Ordinal = ps.Count };
                var start = r.Position;
                p.Type = r.Byte();
                p.MaxLength = ReadTypeInfo(r, p.Type);
                p.TypeInfo = r.Slice(start, r.Position);
                p.Value = ReadValue(r, p.Type, p.MaxLength);
                ps.Add(p);
            }
            if (proc.Equals("sp_executesql", StringComparison.OrdinalIgnoreCase))
                Run((string)ps[0].Value, ps.Skip(2).ToList(), reply, true);
            else
            {
                var names = string.Join(", ", ps.Select(p => p.Name));
                Run("SELECT * FROM " + proc + "(" + names + ")", ps, reply, true);
            }
        }

        private static int ReadTypeInfo(Reader r, byte type)
        {
            switch (type)
            {
                case 0x30: case 0x32: return 1;
                case 0x34: return 2;
                case 0x38: case 0x3A: case 0x3B: case 0x7A: return 4;
                case 0x3C: case 0x3D: case 0x3E: case 0x7F: return 8;
                case 0x28: return 3;
                case GuidN: case IntN: case BitN: case FltN: case DateTimeN: case 0x6E: return r.Byte();
                case DecimalN: case NumericN: var length = r.Byte(); r.Byte(); r.Byte(); return length;
                case 0x29: case 0x2A: case 0x2B: r.Byte(); return -1;
                case NVarChar: case VarChar: case NChar: case Char: var size = r.UInt16(); r.Skip(5); return size;
                case VarBinary: case Binary: return r.UInt16();
                case Text: case NText: var longSize = r.Int32(); r.Skip(5); return longSize;
                case Image: return r.Int32();
                default: throw new NotSupportedException("parameter type 0x" + type.ToString("X2"));
            }
        }

        private static object ReadValue(Reader r, byte type, int maxLength)
        {
            switch (type)
            {
                case 0x30: return (int)r.Byte();
                case 0x32: return r.Byte() != 0 ? 1 : 0;
                case 0x34: return (int)r.Int16();
                case 0x38: return r.Int32();
                case 0x7F: return r.Int64();
                case 0x3E: return r.Double();
                case 0x3B: return (double)r.Single();
                case 0x3D: return r.DateTime();
                case NVarChar: case NChar: case VarChar: case Char: case VarBinary: case Binary:
                    var bytes = maxLength == 0xFFFF ? r.Plp() : r.Bytes(r.UInt16(), 0xFFFF);
                    return Decode(type, bytes);
                case Text: case NText: case Image:
                    var textLength = r.Int32();
                    return textLength == -1 ? DBNull.Value : Decode(type, r.Bytes(textLength));
            }
            var n = r.Byte();
            if (n == 0) return DBNull.Value;
            switch (type)
            {
                case GuidN: return new Guid(r.Bytes(16));
                case IntN: return n == 1 ? r.Byte() : n == 2 ? r.Int16() : n == 4 ? r.Int32() : (object)r.Int64();
                case BitN: return r.Byte() != 0 ? 1 : 0;
                case FltN: return n == 4 ? r.Single() : r.Double();
                case DateTimeN: return n == 8 ? r.DateTime() : new DateTime(1900, 1, 1).AddDays(r.UInt16()).AddMinutes(r.UInt16());
                case DecimalN: case NumericN:
                    var sign = r.Byte();
                    var digits = r.Bytes(n - 1).Concat(new byte[17 - n]).ToArray();
                    var value = new decimal(BitConverter.ToInt32(digits, 0), BitConverter.ToInt32(digits, 4), BitConverter.ToInt32(digits, 8), sign == 0, 0);
                    return value;
                case 0x28: var d = r.Bytes(3); return new DateTime(1, 1, 1).AddDays(d[0] | (d[1] << 8) | (d[2] << 16));
                // Parameters of time, datetime2 and datetimeoffset (0x29 to 0x2B), and of other
                // unlisted length-prefixed types, are skipped and passed on as NULL. SQL Server
                // keeps their values.
                default: r.Skip(n); return DBNull.Value;
            }
        }

        private static object Decode(byte type, byte[] bytes)
        {
            if (bytes == null) return DBNull.Value;
            if (type == NVarChar || type == NChar || type == NText) return Encoding.Unicode.GetString(bytes);
            if (type == VarChar || type == Char || type == Text) return CodePage.GetString(bytes);
            return bytes;
        }

        // ---- running SQL
        private void Run(string sql, List<Param> ps, Tokens reply, bool inProc)
        {
            byte done = inProc ? (byte)0xFF : (byte)0xFD;
            string output = null;
            NpgsqlTransaction own = null;
            try
            {
                var pgSql = TSql.Translate(sql, out output, out var keyType);
                // The insert of an OUTPUT ... INTO batch is undone when its key doesn't fit the table variable.
                if (output != null && transaction == null) own = db.BeginTransaction();
                using var command = new NpgsqlCommand(pgSql, db, transaction ?? own);
                foreach (var p in ps ?? new List<Param>())
                {
                    if ((p.Status & 1) != 0 && p.Name.TrimStart('@').Equals(output, StringComparison.OrdinalIgnoreCase)) continue;
                    var parameter = new NpgsqlParameter(p.Name.TrimStart('@'), p.Value ?? DBNull.Value);
                    if (p.Value is string || p.Value is DBNull) parameter.NpgsqlDbType = NpgsqlDbType.Unknown;
                    command.Parameters.Add(parameter);
                }
                object outputValue = null;
                using (var reader = command.ExecuteReader())
                {
                    do
                    {
                        if (reader.FieldCount == 0) continue;
                        if (output != null)
                        {
                            if (reader.Read()) outputValue = TSql.Declared(reader.GetValue(0), keyType);
                            while (reader.Read()) { }
                            continue;
                        }
                        reply.Rows(reader, done);
                    } while (reader.NextResult());
                    var affected = Math.Max(reader.RecordsAffected, 0);
                    // One DONE with the reader's affected-row count closes the whole request here,
                    // where SQL Server sends a DONE or DONEINPROC for each statement.
                    reply.Done(done, 0x10, 0xC3, affected);
                }
                own?.Commit();
                if (inProc)
                {
                    // The return status is always 0 here. SQL Server reports the value of the
                    // procedure's RETURN.
                    reply.Token(0x79, BitConverter.GetBytes(0));
                    foreach (var p in ps.Where(p => (p.Status & 1) != 0))
                    {
                        var value = p.Name.TrimStart('@').Equals(output, StringComparison.OrdinalIgnoreCase) ? outputValue : p.Value;
                        reply.ReturnValue(p.Ordinal + 2, p.Name, p.TypeInfo, p.Type, p.MaxLength, value);
                    }
                    reply.Done(0xFE, 0, 0xE0, 0);
                }
            }
            catch (Exception ex) when (ex is PostgresException || ex is NpgsqlException || ex is InvalidOperationException || ex is FormatException || ex is InvalidCastException || ex is SqlServerError)
            {
                own?.Rollback();
                // Every error here is number 50000 at severity 16, with the SQL text appended,
                // unless an SqlServerError supplies its number. SQL Server gives each error its
                // own number, severity and line.
                reply.Error((ex as SqlServerError)?.Number ?? 50000, 16, ex.Message + " [" + sql + "]");
                reply.Done(inProc ? (byte)0xFE : (byte)0xFD, 0x02, 0, 0);
            }
        }

        // ---- token writer
        private class Tokens
        {
            private readonly MemoryStream data = new MemoryStream();
            public byte[] ToArray() => data.ToArray();

            public byte[] BVarChar(string s) => new[] { (byte)s.Length }.Concat(Encoding.Unicode.GetBytes(s)).ToArray();

            public void Token(byte token, byte[] body)
            {
                data.WriteByte(token);
                if (token != 0x79) data.Write(BitConverter.GetBytes((ushort)body.Length));
                data.Write(body);
            }

            public void EnvChange(byte type, byte[] newValue, byte[] oldValue) =>
                Token(0xE3, new[] { type }.Concat(newValue).Concat(oldValue).ToArray());

            public void Done(byte token, ushort status, ushort command, long rows)
            {
                data.WriteByte(token);
                data.Write(BitConverter.GetBytes(status));
                data.Write(BitConverter.GetBytes(command));
                data.Write(BitConverter.GetBytes(rows));
            }

            public void Error(int number, byte severity, string message)
            {
                var body = new MemoryStream();
                body.Write(BitConverter.GetBytes(number));
                body.WriteByte(1);
                body.WriteByte(severity);
                body.Write(BitConverter.GetBytes((ushort)message.Length));
                body.Write(Encoding.Unicode.GetBytes(message));
                body.Write(BVarChar("standin"));
                body.Write(BVarChar(""));
                body.Write(BitConverter.GetBytes(1));
                Token(0xAA, body.ToArray());
            }

            public void ReturnValue(int ordinal, string name, byte[] typeInfo, byte type, int maxLength, object value)
            {
                data.WriteByte(0xAC);
                data.Write(BitConverter.GetBytes((ushort)ordinal));
                data.Write(BVarChar(name));
                data.WriteByte(1);
                data.Write(new byte[6]);
                data.Write(typeInfo);
                WriteValue(type, maxLength, value);
            }

            /// <summary>COLMETADATA, the rows and DONE for one result set.</summary>
            public void Rows(NpgsqlDataReader reader, byte done)
            {
                var types = new (byte, int)[reader.FieldCount];
                data.WriteByte(0x81);
                data.Write(BitConverter.GetBytes((ushort)reader.FieldCount));
                for (int i = 0; i < reader.FieldCount; i++)
                {
                    var t = reader.GetFieldType(i);
                    // PostgreSQL numeric, real and double values all go out as 8-byte floats, so
                    // SqlClient reads them as double rather than as the decimal a SQL Server
                    // decimal column would give. Every type not listed goes out as nvarchar(max).
                    types[i] = t == typeof(Guid) ? (GuidN, 16) : t == typeof(bool) ? (BitN, 1) : t == typeof(short) ? (IntN, 2)
                        : t == typeof(int) ? (IntN, 4) : t == typeof(long) ? (IntN, 8)
                        : t == typeof(double) || t == typeof(float) || t == typeof(decimal) ? (FltN, 8)
                        : t == typeof(DateTime) ? (DateTimeN, 8) : t == typeof(byte[]) ? (VarBinary, 0xFFFF) : (NVarChar, 0xFFFF);
                    data.Write(new byte[4]);
                    data.Write(BitConverter.GetBytes((ushort)0x09));
                    var (type, size) = types[i];
                    data.WriteByte(type);
                    if (type == NVarChar || type == VarBinary) data.Write(BitConverter.GetBytes((ushort)size)); else data.WriteByte((byte)size);
                    if (type == NVarChar) data.Write(Collation);
                    data.Write(BVarChar(reader.GetName(i)));
                }
                long count = 0;
                while (reader.Read())
                {
                    count++;
                    data.WriteByte(0xD1);
                    for (int i = 0; i < types.Length; i++) WriteValue(types[i].Item1, types[i].Item2, reader.IsDBNull(i) ? null : reader.GetValue(i));
                }
                Done(done, 0x11, 0xC1, count);
            }

            private void WriteValue(byte type, int maxLength, object value)
            {
                if (value is DBNull) value = null;
                switch (type)
                {
                    case NVarChar: case NChar: case VarChar: case Char: case VarBinary: case Binary:
                        var bytes = value == null ? null : value is byte[] b ? b
                            : type == NVarChar || type == NChar ? Encoding.Unicode.GetBytes(Text(value)) : CodePage.GetBytes(Text(value));
                        if (maxLength == 0xFFFF)
                        {
                            if (bytes == null) { data.Write(BitConverter.GetBytes(ulong.MaxValue)); return; }
                            data.Write(BitConverter.GetBytes((ulong)bytes.Length));
                            if (bytes.Length > 0) { data.Write(BitConverter.GetBytes(bytes.Length)); data.Write(bytes); }
                            data.Write(BitConverter.GetBytes(0));
                        }
                        else
                        {
                            data.Write(BitConverter.GetBytes(bytes == null ? (ushort)0xFFFF : (ushort)bytes.Length));
                            if (bytes != null) data.Write(bytes);
                        }
                        return;
                }
                if (value == null) { data.WriteByte(0); return; }
                switch (type)
                {
                    case GuidN: data.WriteByte(16); data.Write(value is Guid g ? g.ToByteArray() : Guid.Parse(Text(value)).ToByteArray()); break;
                    case BitN: data.WriteByte(1); data.WriteByte(Convert.ToBoolean(value) ? (byte)1 : (byte)0); break;
                    case IntN:
                        data.WriteByte((byte)maxLength);
                        var number = Convert.ToInt64(value);
                        data.Write(BitConverter.GetBytes(number), 0, maxLength);
                        break;
                    case FltN:
                        data.WriteByte((byte)maxLength);
                        if (maxLength == 4) data.Write(BitConverter.GetBytes(Convert.ToSingle(value))); else data.Write(BitConverter.GetBytes(Convert.ToDouble(value)));
                        break;
                    case DateTimeN:
                        var date = Convert.ToDateTime(value);
                        data.WriteByte(8);
                        data.Write(BitConverter.GetBytes((int)(date.Date - new DateTime(1900, 1, 1)).TotalDays));
                        data.Write(BitConverter.GetBytes((uint)Math.Round(date.TimeOfDay.TotalMilliseconds * 0.3)));
                        break;
                    default: data.WriteByte(0); break;
                }
            }

            private static string Text(object value) => value is DateTime d ? d.ToString("yyyy-MM-dd HH:mm:ss.fff") : Convert.ToString(value, System.Globalization.CultureInfo.InvariantCulture);
        }

        // ---- reader of request bodies
        private class Reader
        {
            private readonly byte[] m;
            public int Position;
            public Reader(byte[] m, int position) { this.m = m; Position = position; }
            public bool More => Position < m.Length;
            public byte Byte() => m[Position++];
            public ushort UInt16() { var v = BitConverter.ToUInt16(m, Position); Position += 2; return v; }
            public short Int16() { var v = BitConverter.ToInt16(m, Position); Position += 2; return v; }
            public int Int32() { var v = BitConverter.ToInt32(m, Position); Position += 4; return v; }
            public long Int64() { var v = BitConverter.ToInt64(m, Position); Position += 8; return v; }
            public double Double() { var v = BitConverter.ToDouble(m, Position); Position += 8; return v; }
            public float Single() { var v = BitConverter.ToSingle(m, Position); Position += 4; return v; }
            public void Skip(int n) => Position += n;
            public byte[] Slice(int from, int to) => m.Skip(from).Take(to - from).ToArray();
            public string Unicode(int chars) { var s = Encoding.Unicode.GetString(m, Position, chars * 2); Position += chars * 2; return s; }
            public byte[] Bytes(int n, int nullLength = -1) { if (n == nullLength) return null; var b = Slice(Position, Position + n); Position += n; return b; }

            public DateTime DateTime()
            {
                var days = Int32();
                var ticks = (uint)Int32();
                return new DateTime(1900, 1, 1).AddDays(days).AddMilliseconds(Math.Round(ticks / 0.3));
            }

            public byte[] Plp()
            {
                var total = (ulong)Int64();
                if (total == ulong.MaxValue) return null;
                var body = new MemoryStream();
                for (var chunk = Int32(); chunk > 0; chunk = Int32()) body.Write(Bytes(chunk));
                return body.ToArray();
            }
        }
    }
}
