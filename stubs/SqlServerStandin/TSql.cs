// Stand-in for SQL Server, used because SQL Server can't be had here.
// Small rewrites of the plain T-SQL the program sends, so that MariaDB can run it.
using System.Text;
using System.Text.RegularExpressions;

namespace SqlServerStandin;

public static class TSql
{
    /// <summary>Splits a batch at top-level semicolons (outside strings, quoted names and comments).</summary>
    public static List<string> Split(string sql)
    {
        var list = new List<string>();
        var sb = new StringBuilder();
        int i = 0;
        while (i < sql.Length)
        {
            char c = sql[i];
            // Only semicolons split statements here, though SQL Server parses statements that have
            // none between them. Two statements with no semicolon between them stay one piece. A
            // BEGIN...END block or a procedure body is cut at each inner semicolon, unlike SQL
            // Server, which parses the block as a whole.
            if (c == ';') { Add(list, sb); i++; continue; }
            int end = SkipSpecial(sql, i);
            sb.Append(sql, i, end - i);
            i = end;
        }
        Add(list, sb);
        return list;
    }

    static void Add(List<string> list, StringBuilder sb)
    {
        var s = sb.ToString();
        sb.Clear();
        if (StripComments(s).Trim().Length > 0) list.Add(s.Trim());
    }

    /// <summary>Returns the index after a string literal, quoted name or comment starting at i, or i+1.</summary>
    static int SkipSpecial(string s, int i)
    {
        char c = s[i];
        if (c == '\'' || c == '"' || c == '[' || c == '`')
        {
            char close = c == '[' ? ']' : c;
            int j = i + 1;
            while (j < s.Length)
            {
                if (s[j] == close)
                {
                    if (j + 1 < s.Length && s[j + 1] == close) { j += 2; continue; }
                    return j + 1;
                }
                j++;
            }
            return s.Length;
        }
        if (c == '-' && i + 1 < s.Length && s[i + 1] == '-')
        {
            int j = s.IndexOf('\n', i);
            return j < 0 ? s.Length : j + 1;
        }
        if (c == '/' && i + 1 < s.Length && s[i + 1] == '*')
        {
            int j = s.IndexOf("*/", i + 2, StringComparison.Ordinal);
            return j < 0 ? s.Length : j + 2;
        }
        return i + 1;
    }

    public static string StripComments(string s)
    {
        var sb = new StringBuilder();
        int i = 0;
        while (i < s.Length)
        {
            int end = SkipSpecial(s, i);
            bool comment = (s[i] == '-' || s[i] == '/') && end > i + 1;
            sb.Append(comment ? " " : s.Substring(i, end - i));
            i = end;
        }
        return sb.ToString();
    }

    static readonly Regex SetOption = new Regex(
        @"^\s*set\s+(nocount|fmtonly|no_browsetable|ansi_\w+|quoted_identifier|arithabort|xact_abort|concat_null_yields_null|numeric_roundabort|textsize|language|dateformat|datefirst|lock_timeout|rowcount|implicit_transactions|deadlock_priority|statistics\s+\w+|cursor_close_on_commit|ansi_null_dflt_on)\s+([\w\-]+)\s*",
        RegexOptions.IgnoreCase);

    static readonly Regex TrailingSetOption = new Regex(
        @"\s+set\s+(nocount|fmtonly|no_browsetable)\s+(on|off)\s*$", RegexOptions.IgnoreCase);

    /// <summary>
    /// Removes bare SET options before a statement (and NOCOUNT/FMTONLY/NO_BROWSETABLE after it, as the
    /// client appends them without a semicolon). FMTONLY ON/OFF before the statement sets fmtOnly;
    /// one after it comes back in fmtOnlyAfter.
    /// </summary>
    public static string StripSetOptions(string stmt, ref bool fmtOnly, out bool? fmtOnlyAfter)
    {
        fmtOnlyAfter = null;
        stmt = StripComments(stmt);
        while (true)
        {
            var m = SetOption.Match(stmt);
            if (!m.Success) break;
            if (m.Groups[1].Value.Equals("fmtonly", StringComparison.OrdinalIgnoreCase))
                fmtOnly = m.Groups[2].Value.Equals("on", StringComparison.OrdinalIgnoreCase);
            stmt = stmt.Substring(m.Length);
        }
        while (true)
        {
            var m = TrailingSetOption.Match(stmt);
            if (!m.Success) return stmt.Trim();
            if (m.Groups[1].Value.Equals("fmtonly", StringComparison.OrdinalIgnoreCase))
                fmtOnlyAfter ??= m.Groups[2].Value.Equals("on", StringComparison.OrdinalIgnoreCase);
            stmt = stmt.Substring(0, m.Index);
        }
    }

    /// <summary>
    /// len( becomes char_length(, which counts trailing spaces, while SQL Server's LEN leaves them
    /// out, so 'ab  ' gives 4 here and 2 there.
    /// </summary>
    static readonly (Regex, string)[] Functions =
    {
        (new Regex(@"\bgetdate\s*\(\s*\)", RegexOptions.IgnoreCase), "now()"),
        (new Regex(@"\bgetutcdate\s*\(\s*\)", RegexOptions.IgnoreCase), "utc_timestamp()"),
        (new Regex(@"\bsysdatetime\s*\(\s*\)", RegexOptions.IgnoreCase), "now(6)"),
        (new Regex(@"\bisnull\s*\(", RegexOptions.IgnoreCase), "ifnull("),
        (new Regex(@"\blen\s*\(", RegexOptions.IgnoreCase), "char_length("),
        (new Regex(@"\bnewid\s*\(\s*\)", RegexOptions.IgnoreCase), "uuid()"),
        (new Regex(@"\bscope_identity\s*\(\s*\)|@@identity\b", RegexOptions.IgnoreCase), "last_insert_id()"),
        (new Regex(@"\bwith\s*\(\s*nolock\s*\)|\(\s*nolock\s*\)", RegexOptions.IgnoreCase), ""),
    };

    static readonly Regex DboPrefix = new Regex(@"(`dbo`|\bdbo)\s*\.\s*(?=[`\w])", RegexOptions.IgnoreCase);
    static readonly Regex EmptySchema = new Regex(@"([\w`])\.\.(?=[`\w])");
    static readonly Regex Top = new Regex(@"^(\s*select\s+(?:distinct\s+)?)top\s*\(?\s*(\d+)\s*\)?\s+", RegexOptions.IgnoreCase);

    /// <summary>Rewrites one statement: [x] and "x" to `x`, a few functions, and select top n to limit n.</summary>
    public static string Rewrite(string stmt)
    {
        var sb = new StringBuilder();
        var code = new StringBuilder();
        int i = 0;
        void FlushCode()
        {
            var t = code.ToString();
            foreach (var (re, rep) in Functions) t = re.Replace(t, rep);
            sb.Append(t);
            code.Clear();
        }
        while (i < stmt.Length)
        {
            char c = stmt[i];
            int end = SkipSpecial(stmt, i);
            if (end == i + 1 && c != '\'' && c != '"' && c != '[' && c != '`') { code.Append(c); i++; continue; }
            FlushCode();
            string piece = stmt.Substring(i, end - i);
            if (c == '[' || c == '"')
            {
                string inner = piece.Length >= 2 ? piece.Substring(1, piece.Length - 2) : "";
                inner = c == '[' ? inner.Replace("]]", "]") : inner.Replace("\"\"", "\"");
                sb.Append('`').Append(inner.Replace("`", "``")).Append('`');
            }
            else if (c == '-' || c == '/') sb.Append(' ');
            else sb.Append(piece);
            i = end;
        }
        FlushCode();
        string r = sb.ToString().Trim();
        r = DboPrefix.Replace(r, "");
        r = EmptySchema.Replace(r, "$1.");
        // Only a literal number after TOP at the very start of a SELECT is rewritten. TOP (@n), a
        // TOP inside a subquery, and UPDATE or DELETE TOP stay as written, though SQL Server
        // accepts all of them.
        var m = Top.Match(r);
        if (m.Success) r = m.Groups[1].Value + r.Substring(m.Length) + " limit " + m.Groups[2].Value;
        // Anything after BEGIN TRAN, COMMIT TRAN or ROLLBACK TRAN is dropped, including a
        // transaction or savepoint name. So ROLLBACK TRAN with a savepoint name rolls back the
        // whole transaction here, where SQL Server rolls back only to that savepoint.
        r = Regex.Replace(r, @"^\s*begin\s+tran(saction)?\b.*$", "start transaction", RegexOptions.IgnoreCase | RegexOptions.Singleline);
        r = Regex.Replace(r, @"^\s*(commit|rollback)\s+tran(saction)?\b.*$", "$1", RegexOptions.IgnoreCase | RegexOptions.Singleline);
        return r;
    }

    static readonly HashSet<string> Keywords = new(StringComparer.OrdinalIgnoreCase)
    {
        "select", "insert", "update", "delete", "with", "set", "declare", "if", "begin", "commit", "rollback", "create", "drop",
        "alter", "truncate", "use", "call", "show", "print", "while", "return", "merge", "values", "replace", "do", "start",
        "savepoint", "release", "grant", "revoke", "explain", "describe", "desc", "analyze", "optimize", "lock", "unlock", "handler",
        "load", "rename", "execute", "exec", "prepare", "deallocate", "flush", "kill", "help", "check", "checksum", "repair", "table", "raiserror", "throw",
    };

    /// <summary>A parsed EXEC statement (or a batch made of a bare procedure name and its arguments).</summary>
    public sealed class Exec
    {
        public string Name;
        public List<(string Name, string Value)> Args = new();
    }

    /// <summary>Parses "exec name args" or "name args"; bare names only when isProc says the procedure exists.</summary>
    public static Exec ParseExec(string stmt, Func<string, bool> isProc)
    {
        var s = stmt.Trim();
        var m = Regex.Match(s, @"^exec(ute)?\s+", RegexOptions.IgnoreCase);
        bool explicitExec = m.Success;
        if (explicitExec) s = s.Substring(m.Length);
        else if (s.StartsWith("(")) return null;
        if (s.StartsWith("@") || s.StartsWith("(")) return null;
        // the name: dotted parts, each plain or bracketed
        int i = 0;
        while (i < s.Length && !char.IsWhiteSpace(s[i]) && s[i] != ',' && s[i] != ';' && s[i] != '(')
            i = s[i] == '[' || s[i] == '"' ? SkipSpecial(s, i) : i + 1;
        string name = s.Substring(0, i);
        if (name.Length == 0) return null;
        if (!explicitExec)
        {
            string first = Regex.Match(name, @"^[\w$#]+").Value;
            if (Keywords.Contains(first) || !isProc(name)) return null;
        }
        var e = new Exec { Name = name };
        string rest = s.Substring(i).Trim();
        if (rest.StartsWith("(") && rest.EndsWith(")")) rest = rest.Substring(1, rest.Length - 2);
        foreach (var raw in SplitArgs(rest))
        {
            var a = Regex.Replace(raw.Trim(), @"\s+(output|out)$", "", RegexOptions.IgnoreCase);
            if (a.Length == 0) continue;
            var nm = Regex.Match(a, @"^@([\w$#]+)\s*=\s*");
            if (nm.Success) e.Args.Add((nm.Groups[1].Value, a.Substring(nm.Length).Trim()));
            else e.Args.Add((null, a));
        }
        return e;
    }

    static IEnumerable<string> SplitArgs(string s)
    {
        var sb = new StringBuilder();
        int depth = 0, i = 0;
        while (i < s.Length)
        {
            char c = s[i];
            if (c == '(') depth++;
            if (c == ')') depth--;
            if (c == ',' && depth == 0) { yield return sb.ToString(); sb.Clear(); i++; continue; }
            int end = SkipSpecial(s, i);
            sb.Append(s, i, end - i);
            i = end;
        }
        if (sb.Length > 0) yield return sb.ToString();
    }

    /// <summary>Splits a multipart name ([db].[dbo].[x], db..x, dbo.x) into its unquoted parts.</summary>
    public static List<string> NameParts(string name)
    {
        var parts = new List<string>();
        var sb = new StringBuilder();
        int i = 0;
        while (i < name.Length)
        {
            char c = name[i];
            if (c == '.') { parts.Add(sb.ToString()); sb.Clear(); i++; continue; }
            if (c == '[' || c == '"' || c == '`')
            {
                int end = SkipSpecial(name, i);
                string inner = name.Substring(i + 1, Math.Max(0, end - i - 2));
                sb.Append(c == '[' ? inner.Replace("]]", "]") : inner);
                i = end;
                continue;
            }
            sb.Append(c);
            i++;
        }
        parts.Add(sb.ToString());
        var last = parts[^1];
        int semi = last.IndexOf(';');
        if (semi > 0) parts[^1] = last.Substring(0, semi);
        return parts.Select(p => p.Trim()).ToList();
    }
}
