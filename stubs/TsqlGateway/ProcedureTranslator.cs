// Stands in for SQL Server's stored procedures: turns a T-SQL CREATE PROCEDURE (the one that
// FrmChangePrice.StoredProc.vb lines 25-283 sends, Tool_ST_PriceChange_GetContractRirekiNowPrice) into a
// PL/pgSQL function that behaves the same, reached by psqlODBC's {CALL name(?,…)}
// (FrmChangePrice.Startup.vb ~430). Handled: parameters (OUTPUT ones become OUT: psqlODBC leaves
// output parameters out of the call and reads them from the result row), DECLARE of
// variables and cursors, SET, IF/ELSE, WHILE, BEGIN/END, BREAK, CONTINUE, RETURN, OPEN / FETCH
// NEXT … INTO / CLOSE / DEALLOCATE with @@FETCH_STATUS (a FETCH past the end leaves the
// variables as they were), #temp tables (dropped when the routine ends), EXEC sp_executesql and
// the DML statements between them (through the same rules as plain statements).
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;

namespace TsqlGateway
{
    internal sealed class ProcedureTranslator
    {
        private readonly List<Tok> _t;
        private int _i;
        private readonly Dictionary<string, string> _vars = new Dictionary<string, string>(); // "@name" -> type
        private readonly List<string> _varOrder = new List<string>();
        private readonly HashSet<string> _params = new HashSet<string>();
        private readonly Dictionary<string, string> _cursors = new Dictionary<string, string>(); // name -> query
        private readonly List<string> _temps = new List<string>();
        private readonly HashSet<string> _fetchShadows = new HashSet<string>();

        private static readonly HashSet<string> StatementStart = new HashSet<string>(StringComparer.OrdinalIgnoreCase)
        { "BEGIN", "END", "ELSE", "SET", "SELECT", "INSERT", "UPDATE", "DELETE", "DECLARE", "IF", "WHILE", "RETURN",
          "BREAK", "CONTINUE", "EXEC", "EXECUTE", "OPEN", "FETCH", "CLOSE", "DEALLOCATE", "PRINT", "CREATE", "DROP", "TRUNCATE" };

        private ProcedureTranslator(List<Tok> sig) { _t = sig; }

        /// <summary>sig: the batch's tokens without whitespace and comments, starting CREATE PROCEDURE.</summary>
        public static string Translate(List<Tok> sig) => new ProcedureTranslator(sig).Run();

        private Tok Cur => _i < _t.Count ? _t[_i] : null;
        private bool At(string w) => Cur != null && Cur.Is(w);
        private Tok Take() => _t[_i++];
        private void Expect(string w)
        {
            if (!At(w)) throw new NotSupportedException("expected " + w + " at " + (Cur?.Text ?? "end"));
            _i++;
        }

        private static string VarName(string tsql) => "\"" + tsql.ToLowerInvariant() + "\"";
        private static string CursorName(string tsql) => "\"cur_" + tsql.ToLowerInvariant() + "\"";
        private static string TempName(string tsql) => "\"" + tsql.ToLowerInvariant() + "\"";

        private string Run()
        {
            _i = 2; // CREATE PROCEDURE
            string name = Take().Text;
            if (name.Equals("dbo", StringComparison.OrdinalIgnoreCase) && Cur != null && Cur.IsP(".")) { _i++; name = Take().Text; }
            var ps = new List<string>();
            bool paren = Cur != null && Cur.IsP("(");
            if (paren) _i++;
            while (Cur != null && Cur.Text.StartsWith("@"))
            {
                string p = Take().Text.ToLowerInvariant();
                string type = ReadType();
                string def = "";
                if (Cur != null && Cur.IsP("=")) { _i++; def = " DEFAULT " + Take().Text; }
                bool output = false;
                if (At("OUTPUT") || At("OUT")) { _i++; output = true; }
                _vars[p] = type; _params.Add(p);
                ps.Add((output ? "OUT " : "") + VarName(p) + " " + type + def);
                if (Cur != null && Cur.IsP(",")) _i++;
            }
            if (paren && Cur != null && Cur.IsP(")")) _i++;
            // Procedure options after WITH, such as RECOMPILE or ENCRYPTION, are skipped up to AS
            // and have no effect on the function, where SQL Server would apply them.
            if (At("WITH")) { while (!At("AS")) _i++; }
            Expect("AS");
            var body = new StringBuilder();
            while (Cur != null) Statement(body, 1);

            var sb = new StringBuilder();
            sb.Append("CREATE FUNCTION ").Append(name.ToLowerInvariant()).Append("(").Append(string.Join(", ", ps)).Append(")\n");
            sb.Append("LANGUAGE plpgsql AS $gwproc$\nDECLARE\n");
            // Each call starts with its own @@fetch_status of 0. SQL Server's @@FETCH_STATUS
            // belongs to the connection, so before the first FETCH it still shows the last fetch
            // made anywhere on that connection.
            sb.Append("\t\"@@fetch_status\" int := 0;\n");
            foreach (string v in _varOrder) sb.Append('\t').Append(VarName(v)).Append(' ').Append(_vars[v]).Append(";\n");
            foreach (string v in _fetchShadows) sb.Append('\t').Append(VarName(v + "$")).Append(' ').Append(_vars[v]).Append(";\n");
            foreach (string c in _cursors.Keys) sb.Append('\t').Append(CursorName(c)).Append(" refcursor;\n");
            sb.Append("BEGIN\n").Append(body).Append(DropTemps("\t")).Append("END\n$gwproc$");
            return sb.ToString();
        }

        private string ReadType()
        {
            string type = Take().Text;
            type = TsqlRewriter.MapType(type) ?? type.ToLowerInvariant();
            if (Cur != null && Cur.IsP("("))
            {
                int close = TsqlRewriter.Match(_t, _i);
                type += string.Concat(_t.GetRange(_i, close - _i + 1).Select(x => x.Text));
                _i = close + 1;
            }
            return type;
        }

        private string DropTemps(string ind) =>
            string.Concat(_temps.Select(x => ind + "DROP TABLE IF EXISTS " + TempName(x) + ";\n"));

        /// <summary>One T-SQL statement to PL/pgSQL, appended to sb.</summary>
        private void Statement(StringBuilder sb, int level)
        {
            string ind = new string('\t', level);
            Tok t = Cur;
            if (t.IsP(";")) { _i++; return; }
            if (t.Is("BEGIN"))
            {
                _i++;
                while (!At("END")) { if (Cur == null) throw new NotSupportedException("BEGIN without END"); Statement(sb, level); }
                _i++;
                return;
            }
            if (t.Is("DECLARE"))
            {
                _i++;
                if (_t[_i].Kind == TokenKind.Word && !_t[_i].Text.StartsWith("@") && _i + 1 < _t.Count && _t[_i + 1].Is("CURSOR"))
                {
                    string cur = Take().Text.ToLowerInvariant();
                    while (!At("FOR")) _i++;
                    _i++;
                    _cursors[cur] = Expr(ReadStatementTokens());
                    return;
                }
                while (true)
                {
                    string v = Take().Text.ToLowerInvariant();
                    if (At("AS")) _i++;
                    string type = ReadType();
                    if (!_vars.ContainsKey(v)) _varOrder.Add(v);
                    _vars[v] = type;
                    if (Cur != null && Cur.IsP("="))
                    {
                        _i++;
                        sb.Append(ind).Append(VarName(v)).Append(" := ").Append(Expr(ReadExpression(true))).Append(";\n");
                    }
                    if (Cur != null && Cur.IsP(",")) { _i++; continue; }
                    break;
                }
                return;
            }
            if (t.Is("SET"))
            {
                _i++;
                // The option is dropped, not applied: SET NOCOUNT ON, for one, leaves the row
                // counts PostgreSQL reports as they are.
                if (!Cur.Text.StartsWith("@")) { _i += 2; return; } // SET NOCOUNT ON and other session options
                string v = Take().Text.ToLowerInvariant();
                if (!Cur.IsP("=")) throw new NotSupportedException("SET " + v + " " + Cur.Text);
                _i++;
                sb.Append(ind).Append(VarName(v)).Append(" := ").Append(Expr(ReadExpression(false))).Append(";\n");
                return;
            }
            if (t.Is("IF") || t.Is("WHILE"))
            {
                _i++;
                string cond = Expr(ReadExpression(false));
                bool isIf = t.Is("IF");
                sb.Append(ind).Append(isIf ? "IF " : "WHILE ").Append(cond).Append(isIf ? " THEN\n" : " LOOP\n");
                Statement(sb, level + 1);
                if (isIf && At("ELSE"))
                {
                    _i++;
                    sb.Append(ind).Append("ELSE\n");
                    Statement(sb, level + 1);
                }
                sb.Append(ind).Append(isIf ? "END IF;\n" : "END LOOP;\n");
                return;
            }
            if (t.Is("BREAK")) { _i++; sb.Append(ind).Append("EXIT;\n"); return; }
            if (t.Is("CONTINUE")) { _i++; sb.Append(ind).Append("CONTINUE;\n"); return; }
            if (t.Is("RETURN"))
            {
                _i++;
                if (Cur != null && !StatementStart.Contains(Cur.Text) && !Cur.IsP(";")) ReadExpression(false); // return status: unused
                sb.Append(DropTemps(ind)).Append(ind).Append("RETURN;\n");
                return;
            }
            if (t.Is("OPEN"))
            {
                _i++;
                string c = Take().Text.ToLowerInvariant();
                if (!_cursors.TryGetValue(c, out string q)) throw new NotSupportedException("OPEN of undeclared cursor " + c);
                sb.Append(ind).Append("OPEN ").Append(CursorName(c)).Append(" FOR ").Append(q).Append(";\n");
                return;
            }
            if (t.Is("FETCH"))
            {
                _i++;
                // Only FETCH [NEXT] FROM is taken. FIRST, PRIOR, LAST, ABSOLUTE and RELATIVE,
                // which SQL Server allows on scroll cursors, stop at Expect and throw.
                if (At("NEXT")) _i++;
                Expect("FROM");
                string c = Take().Text.ToLowerInvariant();
                var into = new List<string>();
                if (At("INTO"))
                {
                    _i++;
                    while (true)
                    {
                        into.Add(Take().Text.ToLowerInvariant());
                        if (Cur != null && Cur.IsP(",")) { _i++; continue; }
                        break;
                    }
                }
                // T-SQL leaves the variables unchanged when FETCH finds no row; PL/pgSQL would set
                // them to NULL, so the row goes to shadow variables first.
                foreach (string v in into) _fetchShadows.Add(v);
                sb.Append(ind).Append("FETCH NEXT FROM ").Append(CursorName(c));
                if (into.Count > 0) sb.Append(" INTO ").Append(string.Join(", ", into.Select(v => VarName(v + "$"))));
                sb.Append(";\n").Append(ind).Append("IF FOUND THEN\n");
                foreach (string v in into) sb.Append(ind).Append('\t').Append(VarName(v)).Append(" := ").Append(VarName(v + "$")).Append(";\n");
                // Only 0 and -1 are ever set. SQL Server's -2, for a row that has gone missing
                // since the cursor opened, does not occur here.
                sb.Append(ind).Append("\t\"@@fetch_status\" := 0;\n").Append(ind).Append("ELSE\n")
                  .Append(ind).Append("\t\"@@fetch_status\" := -1;\n").Append(ind).Append("END IF;\n");
                return;
            }
            if (t.Is("CLOSE")) { _i++; sb.Append(ind).Append("CLOSE ").Append(CursorName(Take().Text)).Append(";\n"); return; }
            if (t.Is("DEALLOCATE")) { _i += 2; return; } // the refcursor is reused by the next OPEN
            if (t.Is("EXEC") || t.Is("EXECUTE"))
            {
                _i++;
                // Any EXEC other than sp_executesql, such as a call to another stored procedure,
                // throws here, while SQL Server would run it.
                if (!At("sp_executesql")) throw new NotSupportedException("EXEC " + Cur?.Text);
                _i++;
                // The SQL text is built at run time; #temp names in the procedure's string literals
                // are already renamed (Expr), so PostgreSQL runs it as it stands.
                sb.Append(ind).Append("EXECUTE ").Append(Expr(ReadExpression(true))).Append(";\n");
                // sp_executesql's parameter list, which SQL Server binds into the statement, is
                // refused rather than passed on.
                if (Cur != null && Cur.IsP(",")) throw new NotSupportedException("sp_executesql with parameters");
                return;
            }
            if (t.Is("CREATE") && _i + 2 < _t.Count && _t[_i + 1].Is("TABLE") && _t[_i + 2].Text.StartsWith("#"))
            {
                _i += 2;
                string name = Take().Text;
                if (!_temps.Contains(name, StringComparer.OrdinalIgnoreCase)) _temps.Add(name);
                int close = TsqlRewriter.Match(_t, _i);
                string cols = Expr(_t.GetRange(_i, close - _i + 1));
                _i = close + 1;
                // Dropped again on every way out (RETURN, end); an error rolls the creation back.
                sb.Append(ind).Append("CREATE TEMP TABLE ").Append(TempName(name)).Append(cols).Append(";\n");
                return;
            }
            if (t.Is("INSERT") || t.Is("UPDATE") || t.Is("DELETE") || t.Is("TRUNCATE") || t.Is("DROP") || t.Is("CREATE"))
            {
                sb.Append(ind).Append(Expr(ReadStatementTokens())).Append(";\n");
                return;
            }
            // A statement that starts with SELECT (including SELECT @v = …), PRINT, or any keyword
            // not handled above ends translation with this exception, though SQL Server runs
            // SELECT and PRINT inside procedures.
            throw new NotSupportedException("statement " + t.Text);
        }

        /// <summary>
        /// Tokens of one DML statement or cursor query: T-SQL needs no terminator, so it ends where
        /// the next statement begins (a statement keyword outside parentheses and CASE … END).
        /// </summary>
        private List<Tok> ReadStatementTokens()
        {
            var r = new List<Tok>();
            int depth = 0, cases = 0;
            string kind = Cur.Text.ToUpperInvariant();
            bool sawSet = false, sawSelect = false;
            while (Cur != null)
            {
                Tok t = Cur;
                if (depth == 0 && r.Count > 0)
                {
                    if (t.IsP(";")) { _i++; break; }
                    string w = t.Kind == TokenKind.Word ? t.Text.ToUpperInvariant() : null;
                    string prev = r[r.Count - 1].Text.ToUpperInvariant();
                    bool inUnion = prev == "UNION" || prev == "ALL" || prev == "EXCEPT" || prev == "INTERSECT";
                    if (w == "CASE") cases++;
                    else if (w == "END" && cases > 0) cases--;
                    else if (w != null && StatementStart.Contains(w) && !(w == "ELSE" && cases > 0))
                    {
                        bool partOf = (w == "SET" && kind == "UPDATE" && !sawSet) ||
                                      (w == "SELECT" && (inUnion || (kind == "INSERT" && !sawSelect)));
                        if (!partOf) break;
                        if (w == "SET") sawSet = true;
                        if (w == "SELECT") sawSelect = true;
                    }
                }
                if (t.IsP("(")) depth++;
                else if (t.IsP(")")) depth--;
                r.Add(t);
                _i++;
            }
            return r;
        }

        /// <summary>An expression/condition: up to the next statement keyword outside parentheses.</summary>
        private List<Tok> ReadExpression(bool stopAtComma)
        {
            var r = new List<Tok>();
            int depth = 0, cases = 0;
            while (Cur != null)
            {
                Tok t = Cur;
                if (depth == 0)
                {
                    if (t.IsP(";") || (stopAtComma && t.IsP(","))) break;
                    if (t.Is("CASE")) cases++;
                    else if (t.Is("END") && cases > 0) cases--;
                    else if (r.Count > 0 && t.Kind == TokenKind.Word && StatementStart.Contains(t.Text) && !(t.Is("ELSE") && cases > 0)) break;
                }
                if (t.IsP("(")) depth++;
                else if (t.IsP(")")) depth--;
                r.Add(t);
                _i++;
            }
            if (r.Count == 0) throw new NotSupportedException("empty expression at " + (Cur?.Text ?? "end"));
            return r;
        }

        /// <summary>Tokens to PostgreSQL text: variables, @@FETCH_STATUS and #temp names renamed, then the plain-statement rules.</summary>
        private string Expr(List<Tok> toks)
        {
            var l = new List<Tok>();
            foreach (Tok src in toks)
            {
                var t = new Tok(src.Kind, src.Text) { Bracketed = src.Bracketed };
                // String literals in every statement, not only text meant for sp_executesql, are
                // searched for each #temp name, so a literal that merely contains such a name is
                // changed too, which SQL Server never does.
                if (t.Kind == TokenKind.Word && t.Text.StartsWith("@")) t = new Tok(TokenKind.QIdent, VarName(t.Text));
                else if (t.Kind == TokenKind.Word && t.Text.StartsWith("#")) t = new Tok(TokenKind.QIdent, TempName(t.Text));
                else if (t.Kind == TokenKind.Str)
                {
                    // SQL built as text for sp_executesql names the procedure's #temp tables too
                    foreach (string tmp in _temps)
                        t.Text = ReplaceWord(t.Text, tmp, TempName(tmp));
                }
                if (l.Count > 0) l.Add(new Tok(TokenKind.Space, " "));
                l.Add(t);
            }
            TsqlRewriter.ApplyCommon(l);
            return TsqlRewriter.Join(l);
        }

        private static string ReplaceWord(string s, string word, string with)
        {
            var sb = new StringBuilder();
            int i = 0;
            while (true)
            {
                int j = s.IndexOf(word, i, StringComparison.OrdinalIgnoreCase);
                if (j < 0) { sb.Append(s, i, s.Length - i); break; }
                int e = j + word.Length;
                bool whole = e >= s.Length || !(char.IsLetterOrDigit(s[e]) || s[e] == '_');
                sb.Append(s, i, j - i).Append(whole ? with : s.Substring(j, word.Length));
                i = e;
            }
            return sb.ToString();
        }
    }
}
