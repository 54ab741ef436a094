// Stand-in for SQL Server, used because SQL Server can't be had here.
// SQL batches, RPC calls of stored procedures, sp_executesql and sp_procedure_params_100_managed,
// carried out on MariaDB; MariaDB result sets are streamed back as TDS result sets.
using System.Collections.Concurrent;
using System.Data.Common;
using System.Text.RegularExpressions;
using MySqlConnector;

namespace SqlServerStandin;

/// <summary>A MariaDB procedure and its parameters, as read from information_schema.</summary>
public sealed class ProcInfo
{
    public string Name;
    public List<ProcParam> Params = new();
    public DateTime ReadAt;
}

public sealed class ProcParam
{
    public string Name, Mode, DataType, Dtd;
    public long? CharMax;
    public int? Precision, Scale, DatetimePrecision;
    public bool IsOut => Mode is "OUT" or "INOUT";
}

public sealed partial class Session
{
    static readonly ConcurrentDictionary<string, ProcInfo> s_procs = new();
    static readonly TimeSpan ProcCacheTime = TimeSpan.FromSeconds(2);

    // ---------- SQL batch ----------

    void OnBatch(MessageIn m)
    {
        var r = new TdsReader(m.Data);
        r.SkipAllHeaders();
        string text = r.Ucs2((r.Length - r.Pos) / 2);
        Log.Debug($"[{_spid}] batch: {text}");
        RunText(text, null, Tok.Done);
    }

    /// <summary>Runs T-SQL text statement by statement: SET options, EXEC calls, or rewritten SQL.</summary>
    void RunText(string text, List<Arg> parameters, byte doneToken)
    {
        foreach (var raw in TSql.Split(text))
        {
            string stmt = TSql.StripSetOptions(raw, ref _fmtOnly, out var fmtOnlyAfter);
            try
            {
                if (stmt.Length > 0) RunStatement(stmt, parameters, doneToken);
            }
            finally
            {
                if (fmtOnlyAfter != null) _fmtOnly = fmtOnlyAfter.Value;
            }
        }
    }

    void RunStatement(string stmt, List<Arg> parameters, byte doneToken)
    {
        var exec = TSql.ParseExec(stmt, n => ResolveProc(n) != null);
        if (exec != null)
        {
            var args = exec.Args.Select(a => new Arg { Name = a.Name ?? "", Literal = TSql.Rewrite(a.Value) }).ToList();
            CallProc(exec.Name, args, parameters, Tok.DoneInProc);
            Done(Tok.DoneProc, Tok.DoneMore, Tok.CmdExec, 0);
            return;
        }
        string sql = TSql.Rewrite(stmt);
        string verb = Regex.Match(sql, @"^\s*\(*\s*(\w+)").Groups[1].Value.ToLowerInvariant();
        if (_fmtOnly && verb is not ("select" or "with" or "show")) return;
        Log.Debug($"[{_spid}] sql: {sql}");
        using var cmd = new MySqlCommand(sql, _db);
        AddParameters(cmd, parameters);
        int affected;
        using (var rd = Execute(cmd))
        {
            StreamResults(rd, doneToken, _fmtOnly);
            rd.Close();
            affected = rd.RecordsAffected;
        }
        if (verb is "start" or "commit" or "rollback") _inTxn = verb == "start";
        if (verb is "insert" or "update" or "delete" or "replace" or "merge" && affected >= 0)
            Done(doneToken, Tok.DoneMore | Tok.DoneCount, verb == "insert" ? Tok.CmdInsert : Tok.CmdUpdate, affected);
    }

    /// <summary>Runs a command that an attention (cancel) from the client may interrupt.</summary>
    MySqlDataReader Execute(MySqlCommand cmd)
    {
        _running = cmd;
        try
        {
            if (_attention) throw new TdsError(0, "Operation cancelled by user.");
            return cmd.ExecuteReader();
        }
        finally { _running = null; }
    }

    static void AddParameters(MySqlCommand cmd, List<Arg> parameters)
    {
        if (parameters == null) return;
        foreach (var p in parameters)
            if (p.Name.Length > 0 && !cmd.Parameters.Contains("@" + p.Name))
                cmd.Parameters.AddWithValue("@" + p.Name, p.Value ?? DBNull.Value);
    }

    // ---------- RPC ----------

    void OnRpc(MessageIn m)
    {
        var r = new TdsReader(m.Data);
        r.SkipAllHeaders();
        while (!r.Eof)
        {
            string name = null;
            ushort procId = 0;
            List<Arg> args;
            try
            {
                ushort len = r.U16();
                if (len == 0xFFFF) procId = r.U16(); else name = r.Ucs2(len);
                // The option flags are read and dropped, so a call that asks to skip or reuse
                // column metadata still gets full metadata, unlike SQL Server.
                r.U16(); // option flags
                args = new List<Arg>();
                while (!r.Eof && r.Length - r.Pos > 0)
                {
                    byte next = m.Data[r.Pos];
                    if (next == 0xFF || next == 0xFE || next == 0x80) break;
                    var a = new Arg { Ordinal = args.Count, WireName = r.BVarchar() };
                    a.Name = a.WireName.TrimStart('@');
                    a.Output = (r.U8() & 0x01) != 0;
                    a.Type = TdsType.ReadTypeInfo(r);
                    a.Value = a.Type.ReadValue(r);
                    args.Add(a);
                }
            }
            catch (Exception ex)
            {
                Error(50000, "The stand-in could not read the RPC request: " + ex.Message);
                Done(Tok.DoneProc, Tok.DoneError, 0, 0);
                return;
            }
            if (!r.Eof) r.U8(); // batch separator
            bool more = !r.Eof;
            Log.Debug($"[{_spid}] rpc {name ?? "#" + procId}({string.Join(", ", args.Select(a => a.WireName + "=" + Show(a.Value)))})");
            Guard(() => RunRpc(name, procId, args), Tok.DoneProc, more);
        }
    }

    static string Show(object v) => v is DBNull ? "NULL" : v is string s ? "'" + (s.Length > 80 ? s.Substring(0, 80) + "…" : s) + "'" : Convert.ToString(v);

    void RunRpc(string name, ushort procId, List<Arg> args)
    {
        string last = name == null ? "" : TSql.NameParts(name)[^1];
        if (procId == 10 || last.Equals("sp_executesql", StringComparison.OrdinalIgnoreCase))
        {
            if (args.Count == 0) throw new TdsError(201, "Procedure or function 'sp_executesql' expects parameter '@statement', which was not supplied.");
            string stmt = TdsType.ToText(args[0].Value);
            var parameters = args.Skip(args.Count > 1 ? 2 : 1).ToList();
            RunText(stmt, parameters, Tok.DoneInProc);
            ReturnStatus(0);
            foreach (var a in parameters.Where(a => a.Output)) ReturnValue(a, a.Value);
            return;
        }
        // Among the numbered system procedures only id 10, sp_executesql, is run; SQL Server also
        // accepts the others TDS numbers, such as sp_prepare and sp_execute, which end here in
        // error 50000.
        if (procId != 0) throw new TdsError(50000, $"System procedure id {procId} is not supported by the stand-in.");
        if (last.Equals("sp_procedure_params_100_managed", StringComparison.OrdinalIgnoreCase) ||
            last.Equals("sp_procedure_params_managed", StringComparison.OrdinalIgnoreCase))
        {
            ProcedureParams(args);
            ReturnStatus(0);
            return;
        }
        var outs = CallProc(name, args, null, Tok.DoneInProc);
        // The return status is always 0, where SQL Server sends the value of the procedure's
        // RETURN statement.
        ReturnStatus(0);
        foreach (var a in args.Where(a => a.Output))
            ReturnValue(a, outs.TryGetValue(a, out var v) ? v : a.Value);
    }

    void ReturnStatus(int value)
    {
        _out.U8(Tok.ReturnStatus);
        _out.I32(value);
    }

    void ReturnValue(Arg a, object value)
    {
        var t = a.Type.Nullable();
        _out.U8(Tok.ReturnValue);
        _out.U16(a.Ordinal);
        _out.BVarchar(a.WireName);
        _out.U8(0x01);
        _out.I32(0);
        _out.U16(0x0001);
        t.WriteTypeInfo(_out);
        long mark = _out.Length;
        try { t.WriteValue(_out, value); }
        catch { _out.Truncate(mark); t.WriteValue(_out, null); }
    }

    // ---------- procedures ----------

    /// <summary>Finds a procedure by a possibly qualified name ([db].[dbo].[x], dbo.x, x); null when it doesn't exist.</summary>
    ProcInfo ResolveProc(string rawName)
    {
        var parts = TSql.NameParts(rawName);
        while (parts.Count > 1 && (parts[0].Length == 0 || parts[0].Equals(_database, StringComparison.OrdinalIgnoreCase)
                                   || parts[0].Equals("dbo", StringComparison.OrdinalIgnoreCase)))
            parts.RemoveAt(0);
        if (parts.Count == 1) return LookupProc(parts[0]);
        return LookupProc(string.Join(".", parts)) ?? LookupProc(parts[^1]);
    }

    ProcInfo LookupProc(string name)
    {
        string key = _database.ToLowerInvariant() + "\u0001" + name.ToLowerInvariant();
        if (s_procs.TryGetValue(key, out var cached) && DateTime.UtcNow - cached.ReadAt < ProcCacheTime) return cached;
        ProcInfo info = null;
        using (var cmd = new MySqlCommand(
            @"select r.ROUTINE_NAME, p.PARAMETER_NAME, p.PARAMETER_MODE, p.DATA_TYPE, p.DTD_IDENTIFIER, p.CHARACTER_MAXIMUM_LENGTH,
                     p.NUMERIC_PRECISION, p.NUMERIC_SCALE, p.DATETIME_PRECISION
              from information_schema.ROUTINES r
              left join information_schema.PARAMETERS p on p.SPECIFIC_SCHEMA = r.ROUTINE_SCHEMA and p.SPECIFIC_NAME = r.ROUTINE_NAME
                   and p.ROUTINE_TYPE = 'PROCEDURE' and p.ORDINAL_POSITION > 0
              where r.ROUTINE_SCHEMA = @tds_db and r.ROUTINE_NAME = @tds_name and r.ROUTINE_TYPE = 'PROCEDURE'
              order by p.ORDINAL_POSITION", _db))
        {
            cmd.Parameters.AddWithValue("@tds_db", _database);
            cmd.Parameters.AddWithValue("@tds_name", name);
            using var rd = cmd.ExecuteReader();
            while (rd.Read())
            {
                info ??= new ProcInfo { Name = rd.GetString(0), ReadAt = DateTime.UtcNow };
                if (rd.IsDBNull(1)) continue;
                info.Params.Add(new ProcParam
                {
                    Name = rd.GetString(1),
                    Mode = rd.IsDBNull(2) ? "IN" : rd.GetString(2).ToUpperInvariant(),
                    DataType = rd.IsDBNull(3) ? "" : rd.GetString(3).ToLowerInvariant(),
                    Dtd = rd.IsDBNull(4) ? "" : rd.GetString(4).ToLowerInvariant(),
                    CharMax = rd.IsDBNull(5) ? null : Convert.ToInt64(rd.GetValue(5)),
                    Precision = rd.IsDBNull(6) ? null : Convert.ToInt32(rd.GetValue(6)),
                    Scale = rd.IsDBNull(7) ? null : Convert.ToInt32(rd.GetValue(7)),
                    DatetimePrecision = rd.IsDBNull(8) ? null : Convert.ToInt32(rd.GetValue(8)),
                });
            }
        }
        if (info != null) s_procs[key] = info; else s_procs.TryRemove(key, out _);
        return info;
    }

    /// <summary>
    /// Calls a MariaDB procedure, passing each declared parameter the argument sent under the same name
    /// (or by position when unnamed), NULL when none was sent. Streams its result sets; returns the
    /// values of OUT/INOUT parameters by argument.
    /// </summary>
    Dictionary<Arg, object> CallProc(string rawName, List<Arg> args, List<Arg> textParameters, byte doneToken)
    {
        for (int attempt = 0; ; attempt++)
        {
            var proc = ResolveProc(rawName);
            if (proc == null)
                throw new TdsError(2812, $"Could not find stored procedure '{TSql.NameParts(rawName)[^1]}'.");
            try
            {
                return CallResolved(proc, args, textParameters, doneToken);
            }
            catch (MySqlException ex) when (attempt == 0 && ex.Number is 1305 or 1318)
            {
                s_procs.Clear(); // the procedure changed since it was read: read it again once
            }
        }
    }

    Dictionary<Arg, object> CallResolved(ProcInfo proc, List<Arg> args, List<Arg> textParameters, byte doneToken)
    {
        using var cmd = new MySqlCommand { Connection = _db };
        AddParameters(cmd, textParameters);
        var sets = new List<string> { "@tds_rowcount = NULL" };
        var callArgs = new List<string>();
        var outs = new List<(Arg Arg, string Var)>();
        var unnamed = args.Where(a => a.Name.Length == 0).ToList();
        bool anyNamed = unnamed.Count < args.Count;
        for (int k = 0; k < proc.Params.Count; k++)
        {
            var p = proc.Params[k];
            var a = args.FirstOrDefault(x => x.Name.Equals(p.Name, StringComparison.OrdinalIgnoreCase))
                    ?? (!anyNamed && k < unnamed.Count ? unnamed[k] : null);
            string expr;
            // A parameter with no argument gets NULL and no error, where SQL Server raises error
            // 201 for a missing parameter that has no default.
            if (a == null) expr = "NULL";
            else if (a.Literal != null) expr = a.Literal;
            else
            {
                expr = "@tds_p" + k;
                cmd.Parameters.AddWithValue(expr, ToBackendValue(a.Value, p));
            }
            if (p.IsOut)
            {
                string v = "@tds_o" + k;
                sets.Add($"{v} = {expr}");
                callArgs.Add(v);
                if (a != null) outs.Add((a, v));
            }
            else callArgs.Add(expr);
        }
        cmd.CommandText = "SET " + string.Join(", ", sets) + "; CALL " + Quote(proc.Name) + "(" + string.Join(", ", callArgs) + ")";
        Log.Debug($"[{_spid}] sql: {cmd.CommandText}");

        bool fmt = _fmtOnly;
        // Under FMTONLY the procedure really runs, inside a transaction or savepoint that the
        // finally block rolls back, with only metadata streamed. SQL Server under SET FMTONLY ON
        // runs no statements and only describes their result sets.
        if (fmt) Exec(_inTxn ? "SAVEPOINT tds_fmtonly" : "START TRANSACTION");
        try
        {
            using (var rd = Execute(cmd)) StreamResults(rd, doneToken, fmt);
            var q = "SELECT ROW_COUNT(), @tds_rowcount" + string.Concat(outs.Select(o => ", " + o.Var));
            using var c2 = new MySqlCommand(q, _db);
            using var r2 = c2.ExecuteReader();
            r2.Read();
            long count = r2.IsDBNull(1) ? Convert.ToInt64(r2.GetValue(0)) : Convert.ToInt64(r2.GetValue(1));
            if (count >= 0 && !fmt) Done(doneToken, Tok.DoneMore | Tok.DoneCount, Tok.CmdUpdate, count);
            var result = new Dictionary<Arg, object>();
            for (int i = 0; i < outs.Count; i++) result[outs[i].Arg] = r2.GetValue(2 + i);
            return result;
        }
        finally
        {
            if (fmt) Exec(_inTxn ? "ROLLBACK TO SAVEPOINT tds_fmtonly" : "ROLLBACK");
        }
    }

    static object ToBackendValue(object v, ProcParam p)
    {
        // A TimeSpan for a datetime or timestamp parameter becomes that time on DateTime.MinValue
        // (0001-01-01), whereas SQL Server converts time to datetime on 1900-01-01. For example,
        // 08:30 arrives here as 0001-01-01 08:30.
        if (v is TimeSpan ts && p.DataType is "datetime" or "timestamp") return DateTime.MinValue.Add(ts);
        return v ?? DBNull.Value;
    }

    /// <summary>Answers SqlCommandBuilder.DeriveParameters from information_schema.parameters.</summary>
    void ProcedureParams(List<Arg> args)
    {
        string procName = TdsType.ToText(args.FirstOrDefault(a => a.Name.Equals("procedure_name", StringComparison.OrdinalIgnoreCase))?.Value ?? "");
        var proc = procName.Length == 0 ? null : ResolveProc(procName);
        var nv = TdsType.NVarCharType(128);
        var names = new[] { "PARAMETER_NAME", "PARAMETER_TYPE", "DATA_TYPE", "MANAGED_DATA_TYPE", "CHARACTER_MAXIMUM_LENGTH",
            "NUMERIC_PRECISION", "NUMERIC_SCALE", "TYPE_CATALOG_NAME", "TYPE_SCHEMA_NAME", "TYPE_NAME",
            "XML_CATALOGNAME", "XML_SCHEMANAME", "XML_SCHEMACOLLECTIONNAME", "SS_DATETIME_PRECISION" };
        var types = new[] { nv, TdsType.IntType(2), TdsType.IntType(2), TdsType.IntType(2), TdsType.IntType(4), TdsType.IntType(2), TdsType.IntType(2),
            nv, nv, nv, nv, nv, nv, TdsType.IntType(2) };
        var rows = new List<object[]>();
        if (proc != null)
        {
            rows.Add(new object[] { "@RETURN_VALUE", (short)4, null, (short)8, null, (short)10, (short)0, null, null, "int", null, null, null, null });
            foreach (var p in proc.Params)
            {
                var (sqlDbType, typeName, size, prec, scale) = ManagedType(p);
                short dir = p.Mode switch { "INOUT" => 2, "OUT" => 3, _ => 1 };
                rows.Add(new object[] { "@" + p.Name, dir, null, sqlDbType, size, prec, scale, null, null, typeName, null, null, null,
                    sqlDbType is 4 or 31 or 32 or 33 ? (short)(p.DatetimePrecision ?? 3) : null });
            }
        }
        WriteTable(names, types, rows, Tok.DoneInProc);
    }

    /// <summary>MariaDB parameter type → SqlDbType value, type name, size, precision, scale.</summary>
    static (short, string, object, short, short) ManagedType(ProcParam p)
    {
        int size = p.CharMax is null ? 0 : p.CharMax > 4000 ? -1 : (int)p.CharMax.Value;
        switch (p.DataType)
        {
            case "int": case "integer": case "mediumint": return (8, "int", null, 10, 0);
            case "bigint": return (0, "bigint", null, 19, 0);
            case "smallint": return (16, "smallint", null, 5, 0);
            case "tinyint": return p.Dtd.StartsWith("tinyint(1)") ? (2, "bit", null, 1, 0) : (20, "tinyint", null, 3, 0);
            case "bit": case "bool": case "boolean": return (2, "bit", null, 1, 0);
            case "decimal": case "numeric": return (5, "decimal", null, (short)Math.Min(p.Precision ?? 18, 38), (short)Math.Min(p.Scale ?? 0, 38));
            case "double": case "real": return (6, "float", null, 53, 0);
            case "float": return (13, "real", null, 24, 0);
            case "datetime": case "timestamp": return (4, "datetime", null, 23, 3);
            case "date": return (31, "date", null, 10, 0);
            case "time": return (32, "time", null, 16, 7);
            case "char": case "varchar": case "enum": case "set": return (12, "nvarchar", size, 0, 0);
            case "binary": case "varbinary": return (21, "varbinary", size, 0, 0);
            case "tinyblob": case "blob": case "mediumblob": case "longblob": return (21, "varbinary", -1, 0, 0);
            default: return (12, "nvarchar", -1, 0, 0);
        }
    }

    // ---------- result sets ----------

    /// <summary>Sends every MariaDB result set of the reader as COLMETADATA, ROWs and a DONE.</summary>
    void StreamResults(MySqlDataReader rd, byte doneToken, bool metadataOnly)
    {
        do
        {
            if (rd.FieldCount == 0) continue;
            var schema = rd.GetColumnSchema();
            var types = new TdsType[schema.Count];
            var names = new string[schema.Count];
            var flags = new ushort[schema.Count];
            for (int i = 0; i < types.Length; i++)
            {
                types[i] = MapColumn(schema[i]);
                names[i] = rd.GetName(i);
                flags[i] = schema[i].IsAutoIncrement == true ? (ushort)0x0011 : (ushort)0x0009;
            }
            WriteColMetadata(names, types, flags);
            long n = 0;
            if (!metadataOnly)
            {
                while (!_attention && rd.Read())
                {
                    _out.U8(Tok.Row);
                    for (int i = 0; i < types.Length; i++)
                    {
                        long mark = _out.Length;
                        try
                        {
                            types[i].WriteValue(_out, rd.IsDBNull(i) ? null : rd.GetValue(i));
                        }
                        catch (Exception ex)
                        {
                            // A value the column's TDS type can't encode is cut back out of the
                            // buffer and sent as NULL, noted only in the debug log. SQL Server
                            // does not send NULL in place of a stored value.
                            Log.Debug($"[{_spid}] column {names[i]}: {ex.Message}; sent as NULL");
                            _out.Truncate(mark);
                            types[i].WriteValue(_out, null);
                        }
                    }
                    n++;
                    _out.FlushPartial();
                }
            }
            Done(doneToken, Tok.DoneMore | Tok.DoneCount, Tok.CmdSelect, n);
        } while (rd.NextResult());
    }

    static TdsType MapColumn(DbColumn c)
    {
        var type = c is MySqlDbColumn my ? my.ProviderType : MySqlDbType.VarChar;
        int size = c.ColumnSize ?? -1;
        switch (type)
        {
            case MySqlDbType.Bool: return TdsType.BitType();
            case MySqlDbType.Bit: return size == 1 ? TdsType.BitType() : TdsType.IntType(8);
            case MySqlDbType.UByte: return TdsType.IntType(1);
            case MySqlDbType.Byte: case MySqlDbType.Int16: case MySqlDbType.Year: return TdsType.IntType(2);
            case MySqlDbType.UInt16: case MySqlDbType.Int24: case MySqlDbType.UInt24: case MySqlDbType.Int32: return TdsType.IntType(4);
            case MySqlDbType.UInt32: case MySqlDbType.Int64: case MySqlDbType.UInt64: return TdsType.IntType(8);
            case MySqlDbType.Decimal: case MySqlDbType.NewDecimal:
            {
                int p = Math.Clamp(c.NumericPrecision ?? 38, 1, 38);
                int s = Math.Clamp(c.NumericScale ?? 0, 0, p);
                return TdsType.Numeric(p, s);
            }
            case MySqlDbType.Double: return TdsType.Float(8);
            case MySqlDbType.Float: return TdsType.Float(4);
            case MySqlDbType.DateTime: case MySqlDbType.Timestamp: case MySqlDbType.Newdate: return TdsType.DateTimeType();
            case MySqlDbType.Date: return TdsType.DateType();
            case MySqlDbType.Time: return TdsType.TimeType(7);
            case MySqlDbType.Guid: return TdsType.GuidType();
            case MySqlDbType.Binary: case MySqlDbType.VarBinary: case MySqlDbType.TinyBlob: case MySqlDbType.Blob:
            case MySqlDbType.MediumBlob: case MySqlDbType.LongBlob: case MySqlDbType.Geometry:
                return TdsType.VarBinary(size);
            case MySqlDbType.Null: return TdsType.NVarCharType(1);
            default: return TdsType.NVarCharType(size);
        }
    }
}
