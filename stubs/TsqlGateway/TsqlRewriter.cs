// Stands in for SQL Server's T-SQL parser: rewrites the T-SQL statement forms that 002 sends and
// PostgreSQL 15 cannot parse into PostgreSQL's forms. Every rule names the file that sends the
// form. Rules work on tokens, never on a statement's whole text; SQL that needs no rule passes
// through unchanged.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using System.Text;

namespace TsqlGateway
{
    internal enum TokenKind { Space, Comment, Str, QIdent, Num, Word, Punct, DateLit }

    internal sealed class Tok
    {
        public TokenKind Kind;
        public string Text;
        public bool Bracketed; // was a [bracketed] name
        public Tok(TokenKind kind, string text) { Kind = kind; Text = text; }
        public bool Trivia => Kind == TokenKind.Space || Kind == TokenKind.Comment;
        public bool Is(string word) => (Kind == TokenKind.Word) && string.Equals(Text, word, StringComparison.OrdinalIgnoreCase);
        public bool IsP(string p) => Kind == TokenKind.Punct && Text == p;
        public override string ToString() => Text;
    }

    internal sealed class RewriteResult
    {
        public string Sql;
        public string Answered; // set when the gateway answered the batch itself (CommandComplete tag)
        public string Error;
    }

    internal static class TsqlRewriter
    {
        /// <summary>Rewrites one Query/Parse text. backup(database, path) does BACKUP DATABASE.</summary>
        public static RewriteResult Rewrite(string sql, Func<string, string, string> backup)
        {
            try { return RewriteRules(sql, backup); }
            catch (Exception ex) when (!(ex is OutOfMemoryException))
            {
                // A form no rule understands goes on as sent; PostgreSQL reports what it cannot parse.
                Program.Log("  rewrite failed ({0}): passed on unchanged", ex.Message);
                return new RewriteResult { Sql = sql };
            }
        }

        private static RewriteResult RewriteRules(string sql, Func<string, string, string> backup)
        {
            var result = new RewriteResult { Sql = sql };
            List<Tok> toks;
            try { toks = Tokenize(sql); } catch (FormatException) { return result; }
            var sig = toks.Where(t => !t.Trivia).ToList();
            if (sig.Count == 0) return result;

            // CREATE PROCEDURE (FrmChangePrice.StoredProc.vb 25-283): the whole batch is one routine.
            if (sig[0].Is("CREATE") && sig.Count > 1 && (sig[1].Is("PROCEDURE") || sig[1].Is("PROC")))
            {
                try { result.Sql = ProcedureTranslator.Translate(sig); }
                catch (NotSupportedException ex) { Program.Log("  procedure not translated: {0}", ex.Message); }
                return result;
            }

            var outSql = new StringBuilder();
            bool changed = false;
            var statements = SplitStatements(toks);
            int backups = 0;
            foreach (List<Tok> st in statements)
            {
                var s = st.Where(t => !t.Trivia).ToList();
                string before = Join(st), text;
                if (s.Count >= 2 && s[0].Is("BACKUP") && s[1].Is("DATABASE"))
                {
                    // BACKUP DATABASE [x] TO DISK = N'...' (Mod_Common.vb ~3186): done for real by pg_dump.
                    backups++;
                    string err = Backup(s, backup);
                    if (err != null) result.Error = err;
                    text = NoOp(err) + (s[s.Count - 1].IsP(";") ? ";" : "");
                }
                else
                {
                    text = RewriteStatement(st);
                }
                if (text != before) changed = true;
                outSql.Append(text);
            }
            if (backups > 0 && backups == statements.Count(st => st.Any(t => !t.Trivia && !t.IsP(";"))))
                result.Answered = "BACKUP";
            if (changed) result.Sql = outSql.ToString();
            return result;
        }

        /// <summary>A statement PostgreSQL runs for a BACKUP it cannot answer itself: nothing, or the error.</summary>
        public static string NoOp(string error) =>
            error == null ? "DO $gw$BEGIN END$gw$" : "DO $gw$BEGIN RAISE EXCEPTION '%', " + Quote(error) + "; END$gw$";

        private static string Quote(string s) => "'" + s.Replace("'", "''") + "'";

        private static string Backup(List<Tok> s, Func<string, string, string> backup)
        {
            // BACKUP DATABASE <name> TO DISK = N'<path>' [WITH ...]
            string db = s[2].Kind == TokenKind.QIdent ? s[2].Text.Trim('"') : s[2].Text;
            int disk = s.FindIndex(t => t.Is("DISK"));
            Tok path = disk > 0 ? s.Skip(disk).FirstOrDefault(t => t.Kind == TokenKind.Str) : null;
            if (path == null) return "BACKUP DATABASE: no DISK = '<file>' given";
            return backup(db, StrValue(path.Text));
        }

        internal static string StrValue(string lit)
        {
            int q = lit.IndexOf('\'');
            return lit.Substring(q + 1, lit.Length - q - 2).Replace("''", "'");
        }

        private static List<List<Tok>> SplitStatements(List<Tok> toks)
        {
            var r = new List<List<Tok>>();
            var cur = new List<Tok>();
            int depth = 0;
            foreach (Tok t in toks)
            {
                cur.Add(t);
                if (t.IsP("(")) depth++;
                else if (t.IsP(")")) depth--;
                else if (t.IsP(";") && depth == 0) { r.Add(cur); cur = new List<Tok>(); }
            }
            if (cur.Count > 0) r.Add(cur);
            return r;
        }

        internal static string Join(IEnumerable<Tok> toks)
        {
            var sb = new StringBuilder();
            foreach (Tok t in toks) sb.Append(t.Text);
            return sb.ToString();
        }

        private static string RewriteStatement(List<Tok> st)
        {
            var s = st.Where(t => !t.Trivia).ToList();
            if (s.Count == 0) return Join(st);
            if (s[0].Is("IF")) return IfSelect(st) ?? Join(st);
            if (s[0].Is("DROP") && s.Count > 1 && (s[1].Is("PROCEDURE") || s[1].Is("PROC")))
            {
                // DROP PROCEDURE x (FrmChangePrice.DbSetup.vb ~439) before the CREATE PROCEDURE that
                // ProcedureTranslator turns into a function: DROP ROUTINE drops either kind.
                List<Tok> l = new List<Tok>(st);
                Tok kw = s[1];
                kw.Text = "ROUTINE";
                ApplyCommon(l);
                return Join(l);
            }
            var list = new List<Tok>(st);
            ApplyCommon(list);
            return Join(list);
        }

        /// <summary>
        /// IF &lt;cond&gt; SELECT … [ELSE SELECT …] (Mod_Common.vb GF_CheckTblSystemSetting ~2597,
        /// GF_ChkExistIniOptionRecord ~2848): one SELECT whose rows come from the branch the
        /// condition picks (a NULL condition takes ELSE, as T-SQL does).
        /// </summary>
        private static string IfSelect(List<Tok> st)
        {
            // positions in st (whitespace and comments kept, so each part goes on as it was written)
            var s = Enumerable.Range(0, st.Count).Where(i => !st[i].Trivia && !st[i].IsP(";")).ToList();
            int depth = 0, sel = -1, els = -1, cases = 0;
            for (int k = 1; k < s.Count; k++)
            {
                Tok t = st[s[k]];
                if (t.IsP("(")) depth++;
                else if (t.IsP(")")) depth--;
                else if (depth == 0 && sel < 0 && t.Is("SELECT")) sel = k;
                else if (depth == 0 && sel > 0 && t.Is("CASE")) cases++;
                else if (depth == 0 && sel > 0 && t.Is("END") && cases > 0) cases--;
                else if (depth == 0 && sel > 0 && cases == 0 && t.Is("ELSE")) { els = k; break; }
            }
            if (sel < 0) return null;
            string Part(int fromK, int toK) // significant tokens fromK..toK-1 and the trivia between them
            {
                var l = st.GetRange(s[fromK], s[toK - 1] - s[fromK] + 1);
                ApplyCommon(l);
                return Join(l);
            }
            string cond = Part(1, sel);
            string r = "SELECT * FROM (" + Part(sel, els < 0 ? s.Count : els) + ") AS gw_if1 WHERE (" + cond + ") IS TRUE";
            if (els > 0)
            {
                if (els + 1 >= s.Count || !st[s[els + 1]].Is("SELECT")) return null;
                r += " UNION ALL SELECT * FROM (" + Part(els + 1, s.Count) + ") AS gw_if2 WHERE (" + cond + ") IS NOT TRUE";
            }
            return r;
        }

        private static readonly HashSet<string> TypeWords = new HashSet<string>(StringComparer.OrdinalIgnoreCase)
        { "int", "integer", "bigint", "smallint", "tinyint", "char", "varchar", "nvarchar", "nchar", "datetime",
          "smalldatetime", "timestamp", "date", "decimal", "numeric", "float", "real", "money", "text", "ntext", "bit" };

        /// <summary>The expression-level rules, applied to one statement's tokens in place.</summary>
        internal static void ApplyCommon(List<Tok> l)
        {
            for (int i = 0; i < l.Count; i++)
            {
                Tok t = l[i];
                // [bracketed] names to plain unquoted names so PostgreSQL's case folding matches the
                // unquoted schema (FrmChangePrice.DbSetup.vb CREATE TABLE [dbo].[WrkTPriceChangeGridView]);
                // the [dbo]. / dbo. owner prefix is dropped.
                if (t.Kind == TokenKind.Word && t.Is("dbo") && NextSig(l, i) is int d && l[d].IsP("."))
                {
                    l.RemoveRange(i, d - i + 1); i--; continue;
                }
                // ON [PRIMARY] after CREATE TABLE (FrmChangePrice.DbSetup.vb ~488).
                if (t.Is("ON") && NextSig(l, i) is int p && l[p].Is("PRIMARY") && l[p].Bracketed)
                {
                    l.RemoveRange(i, p - i + 1); i--; continue;
                }
                // DELETE * FROM (FrmSelectMenu.vb 461, the Access path).
                if (t.Is("DELETE") && NextSig(l, i) is int st && l[st].IsP("*"))
                {
                    l.RemoveAt(st); continue;
                }
                // 0xf hex literals (FrmChangePrice.StoredProc.vb 297 "sysstat & 0xf"): PostgreSQL 15 reads
                // 0xf as 0 followed by an alias.
                if (t.Kind == TokenKind.Num && t.Text.StartsWith("0x", StringComparison.OrdinalIgnoreCase))
                {
                    t.Text = long.Parse(t.Text.Substring(2), NumberStyles.HexNumber).ToString(CultureInfo.InvariantCulture);
                    continue;
                }
                // Access #date# literals, should the Access path send them (Mod_Common.vb GF_TypeChangeSQL).
                if (t.Kind == TokenKind.DateLit) { t.Kind = TokenKind.Str; t.Text = Quote(t.Text.Trim('#')); continue; }
                // nvarchar / datetime types (clsPrintReportsMain.vb WrkCSV_List, FrmChangePrice.StoredProc.vb,
                // FrmChangePrice.DbSetup.vb) and Access text(n) (clsPrintReportsMain.vb, Access path).
                if (t.Kind == TokenKind.Word && !(PrevSig(l, i) is int pv && l[pv].IsP(".")))
                {
                    int nx = NextSig(l, i) ?? -1;
                    bool call = nx >= 0 && l[nx].IsP("(");
                    string m = MapType(t.Text);
                    if (m != null && (!call || !t.Is("datetime"))) { t.Text = m; continue; }
                    if (t.Is("text") && call && NextSig(l, nx) is int n1 && l[n1].Kind == TokenKind.Num &&
                        NextSig(l, n1) is int n2 && l[n2].IsP(")"))
                    { t.Text = "varchar"; continue; }
                }
            }
            Convert(l);
            Top(l);
            SelectAliases(l);
        }

        internal static string MapType(string w)
        {
            switch (w.ToLowerInvariant())
            {
                case "nvarchar": return "varchar";
                case "datetime": return "timestamp";
                default: return null;
            }
        }

        /// <summary>
        /// CONVERT(type, x [, style]) to CAST(x AS type) (Mod_Common.vb GF_TypeChangeSQL ~1000,
        /// GF_GetMaxCDSql ~961, GF_Change_SQL_DATE ~890; FrmChangePrice.StoredProc.vb 82). char/varchar without
        /// a length are 30 long, as in T-SQL; date styles 111/112/120/108 become to_char formats.
        /// </summary>
        private static void Convert(List<Tok> l)
        {
            for (int i = l.Count - 1; i >= 0; i--)
            {
                if (!l[i].Is("CONVERT")) continue;
                int? open = NextSig(l, i);
                if (open == null || !l[open.Value].IsP("(")) continue;
                int close = Match(l, open.Value);
                if (close < 0) continue;
                var args = SplitArgs(l, open.Value + 1, close);
                if (args.Count < 2) continue;
                var typeToks = args[0].Where(t => !t.Trivia).ToList();
                if (typeToks.Count == 0 || typeToks[0].Kind != TokenKind.Word || !TypeWords.Contains(typeToks[0].Text)) continue;
                string baseType = typeToks[0].Text.ToLowerInvariant();
                string type = MapType(baseType) ?? baseType;
                string len = typeToks.Count > 1 ? Join(typeToks.Skip(1)) : "";
                if (len.Length == 0 && (type == "char" || type == "varchar")) len = "(30)";
                string expr = Join(args[1]).Trim();
                if (args.Count > 2)
                {
                    string fmt;
                    switch (Join(args[2]).Trim())
                    {
                        case "111": fmt = "YYYY/MM/DD"; break;
                        case "112": fmt = "YYYYMMDD"; break;
                        case "120": fmt = "YYYY-MM-DD HH24:MI:SS"; break;
                        case "108": fmt = "HH24:MI:SS"; break;
                        // Any other style number is dropped and the value is only cast, unlike SQL
                        // Server's CONVERT, which formats the value by each style it defines (101
                        // and 103, for example).
                        default: fmt = null; break;
                    }
                    if (fmt != null) expr = "to_char(" + expr + ", '" + fmt + "')";
                }
                var repl = new Tok(TokenKind.Word, "CAST(" + expr + " AS " + type + len + ")");
                l.RemoveRange(i, close - i + 1);
                l.Insert(i, repl);
            }
        }

        /// <summary>
        /// SELECT TOP n / Top(n) (FrmChangeSyohin.NewContract.vb 63/65) to LIMIT n at the end of that SELECT
        /// (the statement's end, or the parenthesis that closes its subquery).
        /// </summary>
        private static void Top(List<Tok> l)
        {
            for (int i = 0; i < l.Count; i++)
            {
                if (!l[i].Is("SELECT")) continue;
                int? a = NextSig(l, i);
                if (a != null && (l[a.Value].Is("DISTINCT") || l[a.Value].Is("ALL"))) a = NextSig(l, a.Value);
                if (a == null || !l[a.Value].Is("TOP")) continue;
                int? b = NextSig(l, a.Value);
                if (b == null) continue;
                string n;
                int last;
                if (l[b.Value].IsP("("))
                {
                    last = Match(l, b.Value);
                    if (last < 0) continue;
                    n = Join(l.GetRange(b.Value + 1, last - b.Value - 1)).Trim();
                }
                else if (l[b.Value].Kind == TokenKind.Num) { n = l[b.Value].Text; last = b.Value; }
                else continue;
                // end of this SELECT: the ')' closing its level, or the end of the statement
                int depth = 0, end = l.Count;
                for (int j = last + 1; j < l.Count; j++)
                {
                    if (l[j].IsP("(")) depth++;
                    else if (l[j].IsP(")")) { if (depth == 0) { end = j; break; } depth--; }
                    else if (l[j].IsP(";") && depth == 0) { end = j; break; }
                }
                l.Insert(end, new Tok(TokenKind.Word, " LIMIT " + n + " "));
                // Only the count moves to LIMIT: a PERCENT or WITH TIES written after TOP n stays
                // where it was, whereas SQL Server reads both as part of the TOP clause.
                l.RemoveRange(a.Value, last - a.Value + 1);
            }
        }

        /// <summary>
        /// alias = expr in a select list (Mod_Common.vb 746 GF_Change_SQL_CASE_Or_IIF, seikyu_cmn.vb
        /// 3160) to expr AS alias.
        /// </summary>
        private static void SelectAliases(List<Tok> l)
        {
            for (int i = 0; i < l.Count; i++)
            {
                if (!l[i].Is("SELECT")) continue;
                int depth = 0, itemStart = i + 1;
                for (int j = i + 1; j <= l.Count; j++)
                {
                    bool atEnd = j == l.Count;
                    Tok t = atEnd ? null : l[j];
                    if (!atEnd && t.IsP("(")) { depth++; continue; }
                    if (!atEnd && t.IsP(")") && depth > 0) { depth--; continue; }
                    if (depth > 0) continue;
                    bool itemEnd = atEnd || t.IsP(",") || t.IsP(")") || t.IsP(";") || t.Is("FROM") || t.Is("INTO") ||
                                   t.Is("WHERE") || t.Is("UNION") || t.Is("ORDER") || t.Is("GROUP");
                    if (!itemEnd) continue;
                    j += AliasItem(l, itemStart, j);
                    if (atEnd || !t.IsP(",")) break;
                    itemStart = j + 1;
                }
            }
        }

        // Rewrites one select item [start, end) if it is "name = expr"; returns the change in count.
        private static int AliasItem(List<Tok> l, int start, int end)
        {
            int? a = NextSig(l, start - 1);
            if (a == null || a.Value >= end) return 0;
            Tok name = l[a.Value];
            if (name.Kind != TokenKind.Word || name.Text.StartsWith("@") || IsKeyword(name.Text)) return 0;
            int? eq = NextSig(l, a.Value);
            if (eq == null || eq.Value >= end || !l[eq.Value].IsP("=")) return 0;
            int? e = NextSig(l, eq.Value);
            if (e == null || e.Value >= end) return 0;
            // "a = b AS c" is a comparison with its own alias (PostgreSQL's form), not T-SQL's alias
            for (int j = e.Value, depth = 0; j < end; j++)
            {
                if (l[j].IsP("(")) depth++;
                else if (l[j].IsP(")")) depth--;
                else if (depth == 0 && l[j].Is("AS")) return 0;
            }
            string expr = Join(l.GetRange(e.Value, end - e.Value)).TrimEnd();
            string trail = Join(l.GetRange(e.Value, end - e.Value)).Substring(expr.Length);
            int removed = end - a.Value;
            l.RemoveRange(a.Value, removed);
            l.Insert(a.Value, new Tok(TokenKind.Word, expr + " AS " + name.Text + trail));
            return 1 - removed;
        }

        private static bool IsKeyword(string w) =>
            new[] { "DISTINCT", "ALL", "CASE", "NOT", "NULL", "EXISTS" }.Contains(w, StringComparer.OrdinalIgnoreCase);

        // ---- token helpers ----
        internal static int? NextSig(List<Tok> l, int i)
        {
            for (int j = i + 1; j < l.Count; j++) if (!l[j].Trivia) return j;
            return null;
        }

        internal static int? PrevSig(List<Tok> l, int i)
        {
            for (int j = i - 1; j >= 0; j--) if (!l[j].Trivia) return j;
            return null;
        }

        internal static int Match(List<Tok> l, int open)
        {
            int depth = 0;
            for (int j = open; j < l.Count; j++)
            {
                if (l[j].IsP("(")) depth++;
                else if (l[j].IsP(")") && --depth == 0) return j;
            }
            return -1;
        }

        private static List<List<Tok>> SplitArgs(List<Tok> l, int from, int to)
        {
            var r = new List<List<Tok>> { new List<Tok>() };
            int depth = 0;
            for (int j = from; j < to; j++)
            {
                Tok t = l[j];
                if (t.IsP("(")) depth++;
                else if (t.IsP(")")) depth--;
                if (t.IsP(",") && depth == 0) { r.Add(new List<Tok>()); continue; }
                r[r.Count - 1].Add(t);
            }
            return r;
        }

        /// <summary>T-SQL tokens; whitespace and comments kept so unchanged parts stay as sent.</summary>
        internal static List<Tok> Tokenize(string s)
        {
            var r = new List<Tok>();
            int i = 0, n = s.Length;
            while (i < n)
            {
                char c = s[i];
                int st = i;
                if (char.IsWhiteSpace(c))
                {
                    while (i < n && char.IsWhiteSpace(s[i])) i++;
                    r.Add(new Tok(TokenKind.Space, s.Substring(st, i - st)));
                }
                else if (c == '-' && i + 1 < n && s[i + 1] == '-')
                {
                    while (i < n && s[i] != '\n') i++;
                    r.Add(new Tok(TokenKind.Comment, s.Substring(st, i - st)));
                }
                else if (c == '/' && i + 1 < n && s[i + 1] == '*')
                {
                    int e = s.IndexOf("*/", i + 2, StringComparison.Ordinal);
                    i = e < 0 ? n : e + 2;
                    r.Add(new Tok(TokenKind.Comment, s.Substring(st, i - st)));
                }
                else if (c == '\'' || ((c == 'N' || c == 'n' || c == 'E' || c == 'e') && i + 1 < n && s[i + 1] == '\'' && !PrevIsWordChar(s, i)))
                {
                    if (c != '\'') i++;
                    i++;
                    bool backslash = c == 'E' || c == 'e';
                    while (true)
                    {
                        if (i >= n) throw new FormatException("unterminated string");
                        if (backslash && s[i] == '\\') { i += 2; continue; }
                        if (s[i] == '\'') { if (i + 1 < n && s[i + 1] == '\'') { i += 2; continue; } i++; break; }
                        i++;
                    }
                    r.Add(new Tok(TokenKind.Str, s.Substring(st, i - st)));
                }
                else if (c == '"')
                {
                    int e = s.IndexOf('"', i + 1);
                    while (e >= 0 && e + 1 < n && s[e + 1] == '"') e = s.IndexOf('"', e + 2);
                    i = e < 0 ? n : e + 1;
                    r.Add(new Tok(TokenKind.QIdent, s.Substring(st, i - st)));
                }
                else if (c == '[' && !AfterOperand(r))
                {
                    // [name] (T-SQL quoting), told from PostgreSQL's array subscript a[1] by what precedes it
                    int e = s.IndexOf(']', i + 1);
                    string inner = e < 0 ? null : s.Substring(i + 1, e - i - 1);
                    // A bracketed name that holds ]] or other punctuation is not taken as one name
                    // here: only '[' becomes a token and the rest is read on, unlike SQL Server,
                    // which accepts any characters between brackets, with ]] standing for ].
                    if (inner != null && inner.Length > 0 && !char.IsDigit(inner[0]) && inner.All(ch => char.IsLetterOrDigit(ch) || ch == '_' || ch == '#' || ch == '@' || ch == '$' || ch == ' '))
                    {
                        i = e + 1;
                        r.Add(new Tok(TokenKind.Word, inner.Contains(' ') ? "\"" + inner.ToLowerInvariant() + "\"" : inner) { Bracketed = true });
                    }
                    else { i++; r.Add(new Tok(TokenKind.Punct, "[")); }
                }
                else if (char.IsDigit(c) || (c == '.' && i + 1 < n && char.IsDigit(s[i + 1])))
                {
                    if (c == '0' && i + 1 < n && (s[i + 1] == 'x' || s[i + 1] == 'X') && i + 2 < n && Uri.IsHexDigit(s[i + 2]))
                    {
                        i += 2;
                        while (i < n && Uri.IsHexDigit(s[i])) i++;
                    }
                    else
                    {
                        while (i < n && (char.IsDigit(s[i]) || s[i] == '.')) i++;
                        if (i < n && (s[i] == 'e' || s[i] == 'E') && i + 1 < n && (char.IsDigit(s[i + 1]) || ((s[i + 1] == '-' || s[i + 1] == '+') && i + 2 < n && char.IsDigit(s[i + 2]))))
                        {
                            i += 2;
                            while (i < n && char.IsDigit(s[i])) i++;
                        }
                    }
                    r.Add(new Tok(TokenKind.Num, s.Substring(st, i - st)));
                }
                else if (c == '#' && i + 1 < n && char.IsDigit(s[i + 1]) && DateLitEnd(s, i) is int de)
                {
                    i = de;
                    r.Add(new Tok(TokenKind.DateLit, s.Substring(st, i - st)));
                }
                else if (char.IsLetter(c) || c == '_' || c == '@' || c == '#')
                {
                    i++;
                    while (i < n && (char.IsLetterOrDigit(s[i]) || s[i] == '_' || s[i] == '@' || s[i] == '#' || s[i] == '$')) i++;
                    r.Add(new Tok(TokenKind.Word, s.Substring(st, i - st)));
                }
                else if (c == '$' && DollarEnd(s, i) is int qe)
                {
                    i = qe;
                    r.Add(new Tok(TokenKind.Str, s.Substring(st, i - st)));
                }
                else
                {
                    string two = i + 1 < n ? s.Substring(i, 2) : "";
                    if (two == "<>" || two == "<=" || two == ">=" || two == "!=" || two == "::" || two == "||" || two == ":=") i += 2; else i++;
                    r.Add(new Tok(TokenKind.Punct, s.Substring(st, i - st)));
                }
            }
            return r;
        }

        private static bool PrevIsWordChar(string s, int i) => i > 0 && (char.IsLetterOrDigit(s[i - 1]) || s[i - 1] == '_');

        private static bool AfterOperand(List<Tok> r)
        {
            if (r.Count == 0) return false;
            Tok last = r[r.Count - 1];
            if (last.Kind == TokenKind.Num || last.Kind == TokenKind.QIdent || last.IsP(")") || last.IsP("]")) return true;
            return last.Kind == TokenKind.Word && !last.Bracketed;
        }

        // #2014/03/11# style Access date literal: digits and / - : space up to the closing #
        private static int? DateLitEnd(string s, int i)
        {
            int j = i + 1;
            while (j < s.Length && (char.IsDigit(s[j]) || s[j] == '/' || s[j] == '-' || s[j] == ':' || s[j] == ' ')) j++;
            return j < s.Length && s[j] == '#' ? j + 1 : (int?)null;
        }

        // PostgreSQL $tag$ ... $tag$ strings (psqlODBC and other PostgreSQL clients may send them)
        private static int? DollarEnd(string s, int i)
        {
            int j = i + 1;
            while (j < s.Length && (char.IsLetterOrDigit(s[j]) || s[j] == '_')) j++;
            if (j >= s.Length || s[j] != '$') return null;
            string tag = s.Substring(i, j - i + 1);
            int e = s.IndexOf(tag, j + 1, StringComparison.Ordinal);
            return e < 0 ? (int?)null : e + tag.Length;
        }
    }
}
