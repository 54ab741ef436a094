// Stand-in for SQL Server, used because SQL Server can't be had here.
// One client connection: PRELOGIN, LOGIN7, SQL batches, RPC calls, transactions and errors,
// each request carried out on the connection's own MariaDB session.
using System.Net.Sockets;
using MySqlConnector;

namespace SqlServerStandin;

/// <summary>An error to send to the client with a SQL Server error number.</summary>
public sealed class TdsError : Exception
{
    public readonly int Number;
    public TdsError(int number, string message) : base(message) { Number = number; }
}

/// <summary>One parameter or argument of a call.</summary>
public sealed class Arg
{
    public string Name;        // without '@'; empty for positional
    public string WireName;    // as the client sent it
    public object Value = DBNull.Value;
    public string Literal;     // SQL text of an EXEC argument
    public bool Output;
    public TdsType Type;
    public int Ordinal;
}

public sealed partial class Session
{
    readonly TcpClient _client;
    readonly string _backend;
    readonly ushort _spid;
    Stream _net;
    TdsWriter _out;
    MySqlConnection _db;
    string _database = "";
    bool _inTxn, _fmtOnly;
    volatile bool _attention;
    volatile MySqlCommand _running;
    long _txnDesc, _nextDesc;

    public Session(TcpClient client, string backend, ushort spid) { _client = client; _backend = backend; _spid = spid; }

    public void Run()
    {
        try
        {
            _net = _client.GetStream();
            _out = new TdsWriter(_net, _spid);
            while (true)
            {
                var m = MessageIn.Read(_net);
                if (m == null) break;
                Handle(m);
            }
        }
        catch (IOException) { }
        catch (Exception ex) { Log.Info($"[{_spid}] session ended: {ex}"); }
        finally
        {
            try { _db?.Dispose(); } catch { }
            try { _client.Dispose(); } catch { }
        }
    }

    void Handle(MessageIn m)
    {
        if ((m.Status & (Pkt.StatusReset | Pkt.StatusResetSkipTran)) != 0 && _db != null)
            ResetConnection((m.Status & Pkt.StatusResetSkipTran) != 0);
        switch (m.Type)
        {
            case Pkt.PreLogin: OnPreLogin(); break;
            case Pkt.Login7: OnLogin(m); break;
            case Pkt.SqlBatch: WatchAttention(() => Guard(() => OnBatch(m), Tok.Done, false)); break;
            case Pkt.Rpc: WatchAttention(() => OnRpc(m)); break;
            case Pkt.TmRequest: Guard(() => OnTm(m), Tok.Done, false); break;
            case Pkt.Attention:
                _attention = false;
                Done(Tok.Done, Tok.DoneAttn, 0, 0);
                break;
            default:
                // Message types other than the six handled above, such as bulk load, are refused
                // here with error 50000, where SQL Server would carry them out.
                Error(50000, $"TDS message type 0x{m.Type:X2} is not supported by the stand-in");
                Done(Tok.Done, Tok.DoneError, 0, 0);
                break;
        }
        _out.Flush();
    }

    /// <summary>
    /// Runs a request while watching the socket: the client sends nothing during a request except an
    /// attention (cancel), so incoming data cancels the running MariaDB query. The attention itself is
    /// read and answered (DONE with the attention bit) after the request's reply.
    /// </summary>
    void WatchAttention(Action request)
    {
        _attention = false;
        using var timer = new Timer(_ =>
        {
            try
            {
                if (_attention || _client.Available == 0) return;
                _attention = true;
                Log.Debug($"[{_spid}] attention");
                _running?.Cancel();
            }
            catch (Exception ex) { Log.Debug($"[{_spid}] cancel: {ex.Message}"); }
        }, null, 100, 100);
        request();
    }

    /// <summary>Runs a request; an error becomes an ERROR token and a DONE with the error bit.</summary>
    void Guard(Action a, byte doneToken, bool more)
    {
        ushort moreBit = more ? Tok.DoneMore : Tok.DoneFinal;
        long mark = _out.Length;
        try
        {
            EnsureBackend();
            try { a(); }
            catch (MySqlException ex) when (ex.Number == 1046 && _out.Length == mark && _database.Length > 0)
            {
                // the database was dropped and created again (scripts/db.sh load): select it again, retry once
                Exec("USE " + Quote(_database));
                a();
            }
            Done(doneToken, moreBit, 0, 0);
        }
        catch (Exception ex)
        {
            var (number, message) = MapError(ex);
            Log.Info($"[{_spid}] error {number}: {message}");
            Error(number, message);
            Done(doneToken, (ushort)(Tok.DoneError | moreBit), 0, 0);
        }
    }

    static (int, string) MapError(Exception ex)
    {
        switch (ex)
        {
            case TdsError t: return (t.Number, t.Message);
            case MySqlException my:
                // Only these MariaDB numbers map to SQL Server counterparts; any other below 50000
                // becomes 50000, where SQL Server would raise its own specific error.
                int n = my.Number switch
                {
                    1062 => 2627,
                    1216 or 1217 or 1451 or 1452 => 547,
                    1048 or 1364 => 515,
                    1146 => 208,
                    1054 => 207,
                    1213 => 1205,
                    1406 => 8152,
                    1366 or 1292 => 245,
                    1365 => 8134,
                    >= 50000 and < 2000000000 => my.Number,
                    _ => 50000,
                };
                return (n, my.Message);
            case NotSupportedException ns: return (50000, ns.Message);
            default: return (50000, ex.Message);
        }
    }

    // ---------- tokens ----------

    void Done(byte token, ushort status, ushort curCmd, long count)
    {
        _out.U8(token);
        _out.U16(status);
        _out.U16(curCmd);
        _out.I64(count);
    }

    void Error(int number, string message, byte cls = 16, string proc = "") =>
        _out.LenToken(Tok.Error, w =>
        {
            // The server name is always standin and the line number always 1, unlike SQL Server,
            // which reports its own name and the failing line.
            w.I32(number);
            w.U8(1);
            w.U8(cls);
            w.UsVarchar(message);
            w.BVarchar("standin");
            w.BVarchar(proc);
            w.I32(1);
        });

    void EnvString(byte type, string newValue, string oldValue) =>
        _out.LenToken(Tok.EnvChange, w => { w.U8(type); w.BVarchar(newValue); w.BVarchar(oldValue); });

    void EnvBytes(byte type, byte[] newValue, byte[] oldValue) =>
        _out.LenToken(Tok.EnvChange, w =>
        {
            w.U8(type);
            w.U8((byte)newValue.Length); w.Bytes(newValue);
            w.U8((byte)oldValue.Length); w.Bytes(oldValue);
        });

    /// <summary>Writes one result set (COLMETADATA, ROWs, DONE) from explicit columns and rows.</summary>
    void WriteTable(string[] names, TdsType[] types, IEnumerable<object[]> rows, byte doneToken)
    {
        WriteColMetadata(names, types, null);
        long n = 0;
        foreach (var row in rows)
        {
            _out.U8(Tok.Row);
            for (int i = 0; i < types.Length; i++) types[i].WriteValue(_out, row[i]);
            n++;
        }
        Done(doneToken, Tok.DoneMore | Tok.DoneCount, Tok.CmdSelect, n);
    }

    void WriteColMetadata(string[] names, TdsType[] types, ushort[] flags)
    {
        _out.U8(Tok.ColMetadata);
        _out.U16(types.Length);
        for (int i = 0; i < types.Length; i++)
        {
            _out.I32(0);                               // user type
            // With no flags given, every column is declared nullable, whereas SQL Server reports
            // each column's real nullability.
            _out.U16(flags?[i] ?? 0x0009);             // nullable, updatability unknown
            types[i].WriteTypeInfo(_out);
            _out.BVarchar(names[i]);
        }
    }

    // ---------- PRELOGIN and LOGIN7 ----------

    void OnPreLogin()
    {
        // options: VERSION, ENCRYPTION (NOT_SUP), INSTOPT, THREADID, MARS, then the terminator
        var opts = new (byte Token, byte[] Data)[]
        {
            (0x00, new byte[] { 15, 0, 0x10, 0x00, 0, 0 }),
            (0x01, new byte[] { 0x02 }),
            (0x02, new byte[] { 0x00 }),
            (0x03, BitConverter.GetBytes((uint)_spid)),
            (0x04, new byte[] { 0x00 }),
        };
        // Unlike SQL Server, which can negotiate TLS, this stub never offers encryption, and it
        // also refuses MARS.
        int offset = opts.Length * 5 + 1;
        foreach (var (token, data) in opts)
        {
            _out.U8(token);
            _out.U8((byte)(offset >> 8)); _out.U8((byte)offset);
            _out.U8((byte)(data.Length >> 8)); _out.U8((byte)data.Length);
            offset += data.Length;
        }
        _out.U8(0xFF);
        foreach (var (_, data) in opts) _out.Bytes(data);
    }

    void OnLogin(MessageIn m)
    {
        var r = new TdsReader(m.Data);
        string Str(int at) => r.Ucs2At(BitConverter.ToUInt16(m.Data, at), BitConverter.ToUInt16(m.Data, at + 2));
        uint packetSize = BitConverter.ToUInt32(m.Data, 8);
        // The password in LOGIN7 is never read: unlike SQL Server, which checks the login's
        // credentials, login succeeds whenever MariaDB accepts the --backend credentials, and the
        // user name only appears in messages.
        string user = Str(40), app = Str(48), database = Str(68);
        var csb = new MySqlConnectionStringBuilder(_backend) { AllowUserVariables = true, ConvertZeroDateTime = true, NoBackslashEscapes = true };
        if (!string.IsNullOrEmpty(database)) csb.Database = database;
        _database = csb.Database ?? "";
        try
        {
            _db = new MySqlConnection(csb.ConnectionString);
            OpenBackend();
        }
        catch (Exception ex)
        {
            Log.Info($"[{_spid}] login failed for database '{_database}': {ex.Message}");
            bool noDb = ex is MySqlException my && my.Number == 1049;
            Error(noDb ? 4060 : 18456, noDb ? $"Cannot open database \"{_database}\" requested by the login. The login failed. ({ex.Message})"
                                          : $"Login failed for user '{user}'. ({ex.Message})", 14);
            Done(Tok.Done, Tok.DoneError, 0, 0);
            return;
        }
        Log.Debug($"[{_spid}] login user={user} app={app} db={_database}");
        EnvString(1, _database, "master");
        EnvBytes(7, TdsType.DefaultCollation, Array.Empty<byte>());
        EnvString(2, "us_english", "");
        _out.LenToken(Tok.LoginAck, w =>
        {
            w.U8(1);                                    // SQL_TSQL
            w.U8(0x74); w.U8(0x00); w.U8(0x00); w.U8(0x04); // TDS 7.4
            w.BVarchar("SQL Server stand-in");
            w.U8(15); w.U8(0); w.U8(0x10); w.U8(0x00);
        });
        int size = (int)Math.Clamp(packetSize == 0 ? 4096 : packetSize, 512, 32767);
        EnvString(4, size.ToString(), "4096");
        Done(Tok.Done, Tok.DoneFinal, 0, 0);
        _out.Flush();
        _out.PacketSize = size;
    }

    void EnsureBackend()
    {
        if (_db == null) throw new TdsError(18456, "Not logged in.");
        if (_db.State != System.Data.ConnectionState.Open)
        {
            _inTxn = false;
            OpenBackend();
        }
    }

    /// <summary>Opens the MariaDB session with T-SQL string rules: a backslash in a literal is just a backslash.</summary>
    void OpenBackend()
    {
        _db.Open();
        Exec("SET SESSION sql_mode = CONCAT_WS(',', NULLIF(@@SESSION.sql_mode, ''), 'NO_BACKSLASH_ESCAPES')");
    }

    void ResetConnection(bool keepTransaction)
    {
        try
        {
            if (!keepTransaction && _inTxn) { Exec("ROLLBACK"); _inTxn = false; }
        }
        catch (Exception ex) { Log.Debug($"[{_spid}] reset: {ex.Message}"); }
        _fmtOnly = false;
    }

    int Exec(string sql)
    {
        using var cmd = new MySqlCommand(sql, _db);
        return cmd.ExecuteNonQuery();
    }

    // ---------- transactions ----------

    void OnTm(MessageIn m)
    {
        var r = new TdsReader(m.Data);
        r.SkipAllHeaders();
        ushort type = r.U16();
        switch (type)
        {
            case 5: // begin
            {
                byte iso = r.Eof ? (byte)0 : r.U8();
                if (!r.Eof) r.BVarchar();
                Begin(iso);
                break;
            }
            case 7: // commit
            case 8: // rollback
            {
                string name = r.Eof ? "" : r.BVarchar();
                byte flags = r.Eof ? (byte)0 : r.U8();
                if (type == 8 && name.Length > 0 && _inTxn)
                {
                    Exec("ROLLBACK TO SAVEPOINT " + Quote(name));
                    break;
                }
                if (_inTxn) Exec(type == 7 ? "COMMIT" : "ROLLBACK");
                var old = BitConverter.GetBytes(_txnDesc);
                _inTxn = false;
                _txnDesc = 0;
                EnvBytes(type == 7 ? (byte)9 : (byte)10, Array.Empty<byte>(), old);
                if ((flags & 1) != 0)
                {
                    byte iso = r.Eof ? (byte)0 : r.U8();
                    Begin(iso);
                }
                break;
            }
            case 9: // save
                Exec("SAVEPOINT " + Quote(r.BVarchar()));
                break;
            default:
                // Only begin, commit, rollback and save are handled; other transaction manager
                // requests, such as distributed transaction enlistment, which SQL Server supports,
                // fail here with 50000.
                throw new TdsError(50000, $"Transaction request {type} is not supported by the stand-in.");
        }
    }

    void Begin(byte iso)
    {
        string level = iso switch { 1 => "READ UNCOMMITTED", 2 => "READ COMMITTED", 3 => "REPEATABLE READ", 4 => "SERIALIZABLE", _ => null };
        if (level != null) Exec("SET TRANSACTION ISOLATION LEVEL " + level);
        Exec("START TRANSACTION");
        _inTxn = true;
        _txnDesc = ++_nextDesc + ((long)_spid << 32);
        EnvBytes(8, BitConverter.GetBytes(_txnDesc), Array.Empty<byte>());
    }

    static string Quote(string name) => "`" + name.Replace("`", "``") + "`";
}
