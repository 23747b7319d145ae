// Stand-in for SQL Server (see Program.cs): one client connection, from prelogin to its end.
// A stored procedure dbo.[X] is PostgreSQL's function X, called with the input parameters by
// name; those the client leaves to their default are left out. The function's OUT parameter
// RETURN_VALUE becomes the return status and its other OUT parameters the output parameters of
// the same names; a function that returns rows answers with a result set.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Net.Sockets;
using System.Text;
using System.Text.RegularExpressions;
using Npgsql;

namespace SqlServer
{
    class Session
    {
        const byte Prelogin = 0x12, Login7 = 0x10, Rpc = 0x03, Reply = 0x04;

        static readonly Encoding Latin = Encoding.GetEncoding(1252);
        // Latin1_General_CI_AS, code page 1252.
        static readonly byte[] Collation = { 0x09, 0x04, 0xD0, 0x00, 0x34 };

        readonly TcpClient client;
        readonly NetworkStream stream;
        int packetSize = 4096;
        NpgsqlConnection database;

        public Session(TcpClient client)
        {
            this.client = client;
            stream = client.GetStream();
        }

        public void Run()
        {
            try
            {
                byte type;
                byte[] message;
                while ((message = Read(out type)) != null)
                {
                    // Only prelogin, login and RPC after a login are served; SQL batches and the
                    // other requests SQL Server takes get error 50000 instead.
                    if (type == Prelogin)
                        Send(PreloginReply());
                    else if (type == Login7)
                    {
                        if (!Login(message))
                            break;
                    }
                    else if (type == Rpc && database != null)
                        Send(Call(new Reader(message)));
                    else
                        Send(Error(new Tokens(), 50000, "Request type " + type + " not supported").Done(0xFD, 0x02, 0, 0));
                }
            }
            catch (IOException)
            {
            }
            finally
            {
                database?.Dispose();
                client.Close();
            }
        }

        // A message is one or more packets, the last with status bit 0x01.
        byte[] Read(out byte type)
        {
            var message = new MemoryStream();
            type = 0;
            while (true)
            {
                byte[] header = ReadExactly(8);
                if (header == null)
                    return null;
                type = header[0];
                byte[] data = ReadExactly((header[2] << 8 | header[3]) - 8);
                message.Write(data, 0, data.Length);
                if ((header[1] & 0x01) != 0)
                    return message.ToArray();
            }
        }

        byte[] ReadExactly(int count)
        {
            var buffer = new byte[count];
            for (int read = 0, n; read < count; read += n)
                if ((n = stream.Read(buffer, read, count - read)) == 0)
                    return null;
            return buffer;
        }

        void Send(Tokens tokens)
        {
            byte[] data = tokens.ToArray();
            byte packetId = 1;
            int offset = 0;
            do
            {
                int length = Math.Min(packetSize - 8, data.Length - offset);
                bool last = offset + length == data.Length;
                stream.Write(new byte[] { Reply, (byte)(last ? 1 : 0), (byte)((length + 8) >> 8), (byte)(length + 8), 0, 0, packetId++, 0 }, 0, 8);
                stream.Write(data, offset, length);
                offset += length;
            } while (offset < data.Length);
        }

        // VERSION, ENCRYPTION (not supported), INSTOPT and MARS (off).
        static Tokens PreloginReply()
        {
            var reply = new Tokens();
            byte[][] options = { new byte[] { 15, 0, 0x07, 0xD0, 0, 0 }, new byte[] { 0x02 }, new byte[] { 0 }, new byte[] { 0 } };
            byte[] tokens = { 0x00, 0x01, 0x02, 0x04 };
            int offset = options.Length * 5 + 1;
            for (int i = 0; i < options.Length; i++)
            {
                reply.Bytes(tokens[i], (byte)(offset >> 8), (byte)offset, 0, (byte)options[i].Length);
                offset += options[i].Length;
            }
            reply.Bytes(0xFF);
            foreach (byte[] option in options)
                reply.Bytes(option);
            return reply;
        }

        bool Login(byte[] login)
        {
            var reader = new Reader(login);
            // The client's packet size is taken without any range check, whereas SQL Server keeps
            // it within its allowed limits.
            packetSize = BitConverter.ToInt32(login, 8);
            string user = reader.At(40, false), password = reader.At(44, true), name = reader.At(68, false);
            var tokens = new Tokens();
            try
            {
                database = new NpgsqlConnection(new NpgsqlConnectionStringBuilder { Host = "localhost", Username = user, Password = password, Database = name }.ConnectionString);
                database.Open();
            }
            catch (Exception ex)
            {
                Send(Error(tokens, 18456, "Login failed for user '" + user + "'. " + ex.Message).Done(0xFD, 0x02, 0, 0));
                return false;
            }
            tokens.EnvChange(1, Tokens.BVarChar(name), Tokens.BVarChar("master"));
            tokens.EnvChange(7, new[] { (byte)Collation.Length }.Concat(Collation).ToArray(), new byte[] { 0 });
            tokens.EnvChange(4, Tokens.BVarChar(packetSize.ToString()), Tokens.BVarChar("4096"));
            byte[] program = Tokens.BVarChar("SQL Server stand-in");
            tokens.Bytes(0xAD).UShort(1 + 4 + program.Length + 4).Bytes(1, 0x74, 0x00, 0x00, 0x04).Bytes(program).Bytes(15, 0, 0x07, 0xD0);
            Send(tokens.Done(0xFD, 0, 0, 0));
            return true;
        }

        Tokens Call(Reader rpc)
        {
            var tokens = new Tokens();
            // The transaction descriptor in these headers is skipped, so client transactions are
            // not carried to PostgreSQL.
            rpc.Skip(rpc.Int() - 4); // ALL_HEADERS, whose total length counts itself
            int nameLength = rpc.UShort();
            // A call by procedure id (0xFFFF) becomes "#id", which fails the name check below, so
            // SQL Server's built-in procedures such as sp_executesql cannot be called.
            string procedure = Regex.Replace(nameLength == 0xFFFF ? "#" + rpc.UShort() : rpc.Chars(nameLength), @"^(\[?dbo\]?\.)?\[?(.*?)\]?$", "$2");
            // The option flags are read and ignored, where SQL Server honours recompile and
            // no-metadata requests.
            rpc.UShort();
            var parameters = new List<Parameter>();
            while (!rpc.End)
                parameters.Add(rpc.Parameter());
            try
            {
                // Names in a schema other than dbo, or with characters outside \w, are refused
                // here, while SQL Server resolves them.
                if (!Regex.IsMatch(procedure, @"^\w+$") || parameters.Any(p => !Regex.IsMatch(p.Name, @"^@\w+$")))
                    throw new NotSupportedException("Procedure or parameter name not supported: " + procedure);
                bool returnsRows;
                using (var find = new NpgsqlCommand("SELECT proretset FROM pg_proc WHERE proname = lower(@name)", database))
                {
                    find.Parameters.AddWithValue("name", procedure);
                    object found = find.ExecuteScalar();
                    if (found == null)
                        throw new NotSupportedException("Could not find stored procedure '" + procedure + "'.");
                    returnsRows = (bool)found;
                }
                var inputs = parameters.Where(p => !p.Output && !p.Default).ToList();
                using (var call = new NpgsqlCommand("SELECT * FROM " + procedure + "(" + string.Join(", ", inputs.Select(p => p.Name.Substring(1) + " => " + p.Name)) + ")", database))
                {
                    foreach (Parameter p in inputs)
                        call.Parameters.AddWithValue(p.Name.Substring(1), p.Value ?? DBNull.Value);
                    using (NpgsqlDataReader result = call.ExecuteReader())
                    {
                        if (returnsRows)
                            Rows(tokens, result);
                        else
                            OutParameters(tokens, result, parameters);
                    }
                }
                return tokens.Done(0xFE, 0, 0, 0);
            }
            catch (Exception ex) when (ex is NpgsqlException || ex is NotSupportedException)
            {
                // Every failure is error 50000 here, while SQL Server has its own numbers, such as
                // 2812 for a stored procedure it cannot find.
                return Error(tokens, 50000, ex is PostgresException ? ((PostgresException)ex).MessageText : ex.Message).Done(0xFE, 0x02, 0, 0);
            }
        }

        static void Rows(Tokens tokens, NpgsqlDataReader result)
        {
            tokens.Bytes(0x81).UShort(result.FieldCount);
            for (int i = 0; i < result.FieldCount; i++)
                tokens.Int(0).UShort(0x01).Type(result.GetFieldType(i)).Bytes(Tokens.BVarChar(result.GetName(i)));
            long count = 0;
            for (; result.Read(); count++)
            {
                tokens.Bytes(0xD1);
                for (int i = 0; i < result.FieldCount; i++)
                    tokens.Value(result.GetFieldType(i), result.GetValue(i));
            }
            tokens.Done(0xFF, 0x11, 0xC1, count).Bytes(0x79).Int(0);
        }

        static void OutParameters(Tokens tokens, NpgsqlDataReader result, List<Parameter> parameters)
        {
            result.Read();
            int status = 0;
            var values = new Tokens();
            for (int i = 0; i < result.FieldCount; i++)
            {
                string column = result.GetName(i);
                object value = result.GetValue(i);
                int ordinal = parameters.FindIndex(p => p.Output && string.Equals(p.Name.Substring(1), column, StringComparison.OrdinalIgnoreCase));
                if (string.Equals(column, "RETURN_VALUE", StringComparison.OrdinalIgnoreCase))
                    status = value is DBNull ? 0 : Convert.ToInt32(value);
                else if (ordinal >= 0)
                    values.Bytes(0xAC).UShort(ordinal).Bytes(Tokens.BVarChar(parameters[ordinal].Name)).Bytes(0x01).Int(0).UShort(0x01)
                        .Type(result.GetFieldType(i)).Value(result.GetFieldType(i), value);
            }
            tokens.Bytes(0x79).Int(status).Bytes(values.ToArray());
        }

        static Tokens Error(Tokens tokens, int number, string message)
        {
            byte[] text = Encoding.Unicode.GetBytes(message), server = Tokens.BVarChar("dbserver"), procedure = Tokens.BVarChar("");
            return tokens.Bytes(0xAA).UShort(4 + 1 + 1 + 2 + text.Length + server.Length + procedure.Length + 4)
                .Int(number).Bytes(1, 16).UShort(message.Length).Bytes(text).Bytes(server).Bytes(procedure).Int(1);
        }

        class Parameter
        {
            public string Name;
            public bool Output, Default;
            public object Value;
        }

        // Reads a client message: little-endian numbers, UTF-16 names, parameters by TYPE_INFO.
        class Reader
        {
            readonly byte[] data;
            int position;

            public Reader(byte[] data) { this.data = data; }

            public bool End { get { return position >= data.Length; } }
            public void Skip(int count) { position += count; }
            public byte Byte() { return data[position++]; }
            public int UShort() { position += 2; return BitConverter.ToUInt16(data, position - 2); }
            public int Int() { position += 4; return BitConverter.ToInt32(data, position - 4); }

            public byte[] Bytes(int count)
            {
                var bytes = new byte[count];
                Array.Copy(data, position, bytes, 0, count);
                position += count;
                return bytes;
            }

            public string Chars(int count) { return Encoding.Unicode.GetString(Bytes(count * 2)); }

            // A login field: offset and length in characters at "at"; the password comes
            // scrambled, each byte's halves swapped and XORed with 0xA5.
            public string At(int at, bool password)
            {
                position = BitConverter.ToUInt16(data, at);
                byte[] bytes = Bytes(BitConverter.ToUInt16(data, at + 2) * 2);
                if (password)
                    for (int i = 0; i < bytes.Length; i++)
                    {
                        int b = bytes[i] ^ 0xA5;
                        bytes[i] = (byte)((b << 4 | b >> 4) & 0xFF);
                    }
                return Encoding.Unicode.GetString(bytes);
            }

            public Parameter Parameter()
            {
                var p = new Parameter { Name = Chars(Byte()) };
                byte status = Byte();
                p.Output = (status & 0x01) != 0;
                p.Default = (status & 0x02) != 0;
                byte type = Byte();
                // Only integer, bit, character, binary and text parameter types are read;
                // datetime, decimal, float and other types that SQL Server accepts raise
                // NotSupportedException here.
                switch (type)
                {
                    case 0x26: // INTN
                    case 0x68: // BITN
                        Byte();
                        int length = Byte();
                        byte[] value = Bytes(length);
                        if (length > 0)
                            p.Value = type == 0x68 ? (object)(value[0] != 0)
                                : length == 1 ? value[0] : length == 2 ? BitConverter.ToInt16(value, 0)
                                : length == 4 ? BitConverter.ToInt32(value, 0) : (object)BitConverter.ToInt64(value, 0);
                        break;
                    case 0xE7: // NVARCHAR
                    case 0xA7: // VARCHAR
                    case 0xA5: // VARBINARY
                        bool plp = UShort() == 0xFFFF;
                        if (type != 0xA5)
                            Bytes(5);
                        p.Value = Text(type, plp ? Plp() : Short());
                        break;
                    case 0x23: // TEXT
                    case 0x63: // NTEXT
                    case 0x22: // IMAGE
                        Int();
                        if (type != 0x22)
                            Bytes(5);
                        int size = Int();
                        p.Value = Text(type, size < 0 ? null : Bytes(size));
                        break;
                    default:
                        throw new NotSupportedException("Parameter " + p.Name + " of type 0x" + type.ToString("X2") + " not supported");
                }
                return p;
            }

            byte[] Short()
            {
                int length = UShort();
                return length == 0xFFFF ? null : Bytes(length);
            }

            // Partially length-prefixed: a total length, then chunks up to one of length 0.
            byte[] Plp()
            {
                if (BitConverter.ToUInt64(Bytes(8), 0) == ulong.MaxValue)
                    return null;
                var value = new MemoryStream();
                for (int chunk; (chunk = Int()) > 0;)
                    value.Write(Bytes(chunk), 0, chunk);
                return value.ToArray();
            }

            static object Text(byte type, byte[] value)
            {
                if (value == null)
                    return null;
                if (type == 0xE7 || type == 0x63)
                    return Encoding.Unicode.GetString(value);
                if (type == 0xA7 || type == 0x23)
                    return Latin.GetString(value);
                return value;
            }
        }

        // Writes a reply: tokens in little-endian order.
        class Tokens
        {
            readonly MemoryStream data = new MemoryStream();

            public byte[] ToArray() { return data.ToArray(); }

            public Tokens Bytes(params byte[] bytes) { data.Write(bytes, 0, bytes.Length); return this; }
            public Tokens UShort(int value) { return Bytes(BitConverter.GetBytes((ushort)value)); }
            public Tokens Int(int value) { return Bytes(BitConverter.GetBytes(value)); }

            public static byte[] BVarChar(string text)
            {
                return new[] { (byte)text.Length }.Concat(Encoding.Unicode.GetBytes(text)).ToArray();
            }

            public Tokens EnvChange(byte type, byte[] newValue, byte[] oldValue)
            {
                return Bytes(0xE3).UShort(1 + newValue.Length + oldValue.Length).Bytes(type).Bytes(newValue).Bytes(oldValue);
            }

            public Tokens Done(byte token, int status, int command, long count)
            {
                return Bytes(token).UShort(status).UShort(command).Bytes(BitConverter.GetBytes(count));
            }

            // Integers and booleans as INTN and BITN, bytes as VARBINARY, anything else as
            // NVARCHAR.
            public Tokens Type(Type type)
            {
                if (type == typeof(short) || type == typeof(int) || type == typeof(long))
                    return Bytes(0x26, (byte)System.Runtime.InteropServices.Marshal.SizeOf(type));
                if (type == typeof(bool))
                    return Bytes(0x68, 1);
                if (type == typeof(byte[]))
                    return Bytes(0xA5).UShort(8000);
                // Dates, decimals, floats and every other type go out as NVARCHAR text here, where
                // SQL Server sends them in their own TDS types.
                return Bytes(0xE7).UShort(8000).Bytes(Collation);
            }

            public Tokens Value(Type type, object value)
            {
                bool isNull = value is DBNull;
                if (type == typeof(short) || type == typeof(int) || type == typeof(long))
                {
                    int size = System.Runtime.InteropServices.Marshal.SizeOf(type);
                    return isNull ? Bytes(0) : Bytes((byte)size).Bytes(BitConverter.GetBytes(Convert.ToInt64(value)).Take(size).ToArray());
                }
                if (type == typeof(bool))
                    return isNull ? Bytes(0) : Bytes(1, (byte)((bool)value ? 1 : 0));
                byte[] bytes = isNull ? null : type == typeof(byte[]) ? (byte[])value : Encoding.Unicode.GetBytes(Convert.ToString(value, CultureInfo.InvariantCulture));
                return isNull ? UShort(0xFFFF) : UShort(bytes.Length).Bytes(bytes);
            }
        }
    }
}
