// Stand-in for SQL Server, which can't be had on these machines: a TDS 7.4 server on
// 127.0.0.1:1433 for the site's SqlClient. It answers PRELOGIN (no encryption), LOGIN7, SQL
// batches and RPC calls of sp_executesql with NVARCHAR parameters, and hands each statement to
// one in-memory SQLite database, reading a name such as mvldb.dbo.TbRoutesIT as TbRoutesIT.
// Result sets go back with the values' own types, SQLite's errors as error tokens.
// Usage: dotnet TdsServer.dll [file.sql ...]   (each file is run at start: the schema, then data)
using System.Globalization;
using System.Net;
using System.Net.Sockets;
using System.Text;
using System.Text.RegularExpressions;
using Microsoft.Data.Sqlite;

var db = new SqliteConnection("Data Source=:memory:");
db.Open();
foreach (var file in args)
    Execute(File.ReadAllText(file), [], new BinaryWriter(Stream.Null));
var listener = new TcpListener(IPAddress.Loopback, 1433);
listener.Start();
Console.WriteLine("SQL Server stand-in listening on 127.0.0.1:1433");
while (true)
{
    var client = listener.AcceptTcpClient();
    new Thread(() => Serve(client)).Start();
}

void Serve(TcpClient client)
{
    using var stream = client.GetStream();
    try
    {
        while (true)
        {
            var (type, data) = Receive(stream);
            var reply = new MemoryStream();
            var w = new BinaryWriter(reply);
            try
            {
                switch (type)
                {
                    case 0x12: // PRELOGIN: VERSION 16.0, ENCRYPTION 2 (not supported)
                        w.Write(new byte[] { 0, 0, 11, 0, 6, 1, 0, 17, 0, 1, 0xFF, 16, 0, 0, 0, 0, 0, 2 });
                        break;
                    case 0x10: // LOGIN7: any user, database mvldb
                        Token(w, 0xE3, t => { t.Write((byte)1); BVarChar(t, "mvldb"); BVarChar(t, ""); });
                        Token(w, 0xE3, t => { t.Write((byte)7); t.Write((byte)5); t.Write(Collation); t.Write((byte)0); });
                        Token(w, 0xAD, t => { t.Write((byte)1); t.Write(new byte[] { 0x74, 0, 0, 4 }); BVarChar(t, "TdsServer"); t.Write(new byte[] { 16, 0, 0, 0 }); });
                        Done(w, 0, 0);
                        break;
                    case 0x01: // SQL batch, behind ALL_HEADERS
                        var skip = BitConverter.ToInt32(data, 0);
                        Execute(Encoding.Unicode.GetString(data, skip, data.Length - skip), [], w);
                        break;
                    case 0x03: // RPC: sp_executesql(@stmt, @params, values...)
                        var values = RpcValues(data);
                        Execute((string)values[0].Value, values.Skip(2), w);
                        break;
                    // The attention is acknowledged at once and cancels nothing, because each
                    // request is answered in full before the next one is read. SQL Server instead
                    // stops the batch that is running.
                    case 0x06: // attention
                        Done(w, 0x20, 0);
                        break;
                    default:
                        Done(w, 0, 0);
                        break;
                }
            }
            catch (Exception e)
            {
                Token(w, 0xAA, t =>
                {
                    t.Write(50000); t.Write((byte)1); t.Write((byte)16);
                    t.Write((ushort)e.Message.Length); t.Write(Encoding.Unicode.GetBytes(e.Message));
                    BVarChar(t, "TdsServer"); BVarChar(t, ""); t.Write(1);
                });
                Done(w, 2, 0);
            }
            Send(stream, reply.ToArray());
        }
    }
    catch (IOException) { } // the client has gone
}

static (int, byte[]) Receive(Stream s)
{
    var body = new MemoryStream();
    var head = new byte[8];
    do
    {
        s.ReadExactly(head);
        var part = new byte[(head[2] << 8 | head[3]) - 8];
        s.ReadExactly(part);
        body.Write(part);
    } while ((head[1] & 1) == 0);
    return (head[0], body.ToArray());
}

static void Send(Stream s, byte[] data)
{
    byte id = 1;
    for (int at = 0; ; at += 4088)
    {
        int n = Math.Min(4088, data.Length - at);
        bool last = at + n == data.Length;
        s.Write([4, (byte)(last ? 1 : 0), (byte)((n + 8) >> 8), (byte)(n + 8), 0, 0, id++, 0]);
        s.Write(data, at, n);
        if (last) return;
    }
}

static List<KeyValuePair<string, object>> RpcValues(byte[] data)
{
    int p = BitConverter.ToInt32(data, 0);
    var nameLength = BitConverter.ToUInt16(data, p);
    p += nameLength == 0xFFFF ? 4 : 2 + 2 * nameLength;
    p += 2; // option flags
    var values = new List<KeyValuePair<string, object>>();
    while (p < data.Length)
    {
        var name = Encoding.Unicode.GetString(data, p + 1, 2 * data[p]);
        p += 1 + 2 * data[p] + 1; // name, status flags
        var type = data[p];
        if (type != 0xE7 && type != 0xEF)
            throw new NotSupportedException($"parameter {name}: type 0x{type:X2} is not NVARCHAR");
        int max = BitConverter.ToUInt16(data, p + 1);
        p += 8; // type, max length, collation
        var bytes = new MemoryStream();
        object value = DBNull.Value;
        if (max == 0xFFFF) // PLP: total length, then chunks up to an empty one
        {
            var total = BitConverter.ToInt64(data, p);
            p += 8;
            for (int n; total != -1 && (n = BitConverter.ToInt32(data, p)) != 0; p += n)
                bytes.Write(data, p += 4, n);
            if (total != -1) { p += 4; value = Encoding.Unicode.GetString(bytes.ToArray()); }
        }
        else
        {
            int n = BitConverter.ToUInt16(data, p);
            p += 2;
            if (n != 0xFFFF) { value = Encoding.Unicode.GetString(data, p, n); p += n; }
        }
        values.Add(new(name, value));
    }
    return values;
}

void Execute(string sql, IEnumerable<KeyValuePair<string, object>> parameters, BinaryWriter w)
{
    // One lock makes all connections take turns on the single in-memory database, where SQL Server
    // runs sessions side by side.
    lock (db)
    {
        using var command = db.CreateCommand();
        sql = Regex.Replace(sql, @"\b\w+\.dbo\.", "");
        // SQL Server names a selected t.Col "Col", which an ORDER BY may name alone: SQLite needs the alias.
        command.CommandText = Regex.Replace(sql, @"\bSELECT\b.*?\bFROM\b", m => Regex.Replace(m.Value,
            @"\b[A-Za-z_]\w*\.([A-Za-z_]\w*)(?=\s*(,|\bFROM\b))", "$0 AS $1"), RegexOptions.Singleline | RegexOptions.IgnoreCase);
        foreach (var (name, value) in parameters)
            command.Parameters.AddWithValue(name, value);
        using var reader = command.ExecuteReader();
        do
        {
            if (reader.FieldCount == 0)
                continue;
            var rows = new List<object[]>();
            while (reader.Read())
            {
                var row = new object[reader.FieldCount];
                reader.GetValues(row);
                rows.Add(row);
            }
            var types = new byte[reader.FieldCount];
            w.Write((byte)0x81);
            w.Write((ushort)types.Length);
            for (int i = 0; i < types.Length; i++)
            {
                // A column's type comes from its first non-null value: integers become BIGINT,
                // reals become FLOAT, and all else, including all-null columns, becomes
                // NVARCHAR(4000). SQL Server sends each column's declared type instead.
                types[i] = rows.Select(r => r[i]).FirstOrDefault(v => v is not DBNull) switch
                {
                    long => 0x26, // INTN(8)
                    double => 0x6D, // FLTN(8)
                    _ => 0xE7, // NVARCHAR(4000)
                };
                w.Write(0); w.Write((ushort)1); w.Write(types[i]);
                if (types[i] == 0xE7) { w.Write((ushort)8000); w.Write(Collation); }
                else w.Write((byte)8);
                BVarChar(w, reader.GetName(i));
            }
            foreach (var row in rows)
            {
                w.Write((byte)0xD1);
                for (int i = 0; i < types.Length; i++)
                {
                    if (types[i] == 0xE7 && row[i] is DBNull) w.Write((ushort)0xFFFF);
                    else if (types[i] == 0xE7)
                    {
                        var text = Encoding.Unicode.GetBytes(Convert.ToString(row[i], CultureInfo.InvariantCulture));
                        w.Write((ushort)text.Length); w.Write(text);
                    }
                    else if (row[i] is DBNull) w.Write((byte)0);
                    else if (types[i] == 0x26) { w.Write((byte)8); w.Write(Convert.ToInt64(row[i])); }
                    else { w.Write((byte)8); w.Write(Convert.ToDouble(row[i])); }
                }
            }
            Done(w, 0x11, rows.Count);
        } while (reader.NextResult());
        Done(w, (ushort)(reader.RecordsAffected < 0 ? 0 : 0x10), Math.Max(reader.RecordsAffected, 0));
    }
}

static void Token(BinaryWriter w, byte type, Action<BinaryWriter> write)
{
    var body = new MemoryStream();
    write(new BinaryWriter(body));
    w.Write(type); w.Write((ushort)body.Length); w.Write(body.ToArray());
}

static void BVarChar(BinaryWriter w, string s)
{
    w.Write((byte)s.Length); w.Write(Encoding.Unicode.GetBytes(s));
}

static void Done(BinaryWriter w, ushort status, long count)
{
    w.Write((byte)0xFD); w.Write(status); w.Write((ushort)0); w.Write(count);
}

partial class Program
{
    // SQL_Latin1_General_CP1_CI_AS: LCID 0x0409 with its flags, sort ID 52
    static readonly byte[] Collation = [0x09, 0x04, 0xD0, 0x00, 0x34];
}
