// Stand-in for SQL Server's T-SQL front end: splits a batch into statements and rewrites the
// dialect bits the callers send (square-bracket identifiers, the dbo schema, N'' strings, TOP n,
// GETDATE(), SCOPE_IDENTITY()/@@IDENTITY, ISNULL/LEN, IDENTITY and CLUSTERED in CREATE TABLE,
// ALTER TABLE ... ADD, INFORMATION_SCHEMA views) into SQLite's dialect. Values stay parameters.
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;

namespace SqlServerStandIn
{
    enum TK { Word, Ident, Str, Num, Blob, Var, Sym, Space }

    sealed class Tok
    {
        public TK K;
        public string T;          // Word/Num/Sym/Var: as written; Ident/Str: unquoted content; Blob: hex digits
        public Tok(TK k, string t) { K = k; T = t; }
        public bool Is(string word) => (K == TK.Word || K == TK.Sym) && string.Equals(T, word, StringComparison.OrdinalIgnoreCase);
        public bool IsName => K == TK.Word || K == TK.Ident;
        public override string ToString()
        {
            switch (K)
            {
                case TK.Ident: return "\"" + T.Replace("\"", "\"\"") + "\"";
                case TK.Str: return "'" + T.Replace("'", "''") + "'";
                case TK.Blob: return "x'" + T + "'";
                case TK.Space: return " ";
                default: return T;
            }
        }
    }

    static class TSql
    {
        /// <summary>Splits T-SQL text into tokens; comments become spaces.</summary>
        public static List<Tok> Tokenize(string s)
        {
            var r = new List<Tok>();
            int i = 0, n = s.Length;
            while (i < n)
            {
                char c = s[i];
                if (char.IsWhiteSpace(c)) { while (i < n && char.IsWhiteSpace(s[i])) i++; AddSpace(r); continue; }
                if (c == '-' && i + 1 < n && s[i + 1] == '-') { while (i < n && s[i] != '\n') i++; AddSpace(r); continue; }
                if (c == '/' && i + 1 < n && s[i + 1] == '*')
                {
                    int e = s.IndexOf("*/", i + 2, StringComparison.Ordinal);
                    i = e < 0 ? n : e + 2; AddSpace(r); continue;
                }
                // The N prefix is dropped, so N'abc' and 'abc' become the same string token,
                // unlike SQL Server, where N'' is nvarchar and a plain literal is varchar.
                if ((c == 'N' || c == 'n') && i + 1 < n && s[i + 1] == '\'') { i++; c = '\''; }
                if (c == '\'' || c == '"' || c == '[')
                {
                    char close = c == '[' ? ']' : c;
                    var sb = new StringBuilder();
                    i++;
                    while (i < n)
                    {
                        if (s[i] == close)
                        {
                            if (i + 1 < n && s[i + 1] == close) { sb.Append(close); i += 2; continue; }
                            break;
                        }
                        sb.Append(s[i++]);
                    }
                    if (i >= n) throw new SqlError(105, "Unclosed quotation mark after the character string '" + sb + "'.");
                    i++;
                    r.Add(new Tok(c == '\'' ? TK.Str : TK.Ident, sb.ToString()));
                    continue;
                }
                if (c == '0' && i + 1 < n && (s[i + 1] == 'x' || s[i + 1] == 'X'))
                {
                    int st = i + 2; i = st;
                    while (i < n && Uri.IsHexDigit(s[i])) i++;
                    string hex = s.Substring(st, i - st);
                    r.Add(new Tok(TK.Blob, hex.Length % 2 == 1 ? "0" + hex : hex));
                    continue;
                }
                if (char.IsDigit(c) || (c == '.' && i + 1 < n && char.IsDigit(s[i + 1])))
                {
                    int st = i;
                    while (i < n && (char.IsDigit(s[i]) || s[i] == '.')) i++;
                    if (i < n && (s[i] == 'e' || s[i] == 'E'))
                    {
                        i++;
                        if (i < n && (s[i] == '+' || s[i] == '-')) i++;
                        while (i < n && char.IsDigit(s[i])) i++;
                    }
                    r.Add(new Tok(TK.Num, s.Substring(st, i - st)));
                    continue;
                }
                if (c == '@' || c == '#' || c == '_' || char.IsLetter(c))
                {
                    int st = i;
                    i++;
                    while (i < n && (char.IsLetterOrDigit(s[i]) || s[i] == '_' || s[i] == '@' || s[i] == '#' || s[i] == '$')) i++;
                    string w = s.Substring(st, i - st);
                    r.Add(new Tok(c == '@' ? TK.Var : TK.Word, w));
                    continue;
                }
                if (i + 1 < n)
                {
                    string two = s.Substring(i, 2);
                    if (two == "<>" || two == "!=" || two == ">=" || two == "<=" || two == "!<" || two == "!>")
                    {
                        r.Add(new Tok(TK.Sym, two == "!<" ? ">=" : two == "!>" ? "<=" : two));
                        i += 2; continue;
                    }
                }
                r.Add(new Tok(TK.Sym, c.ToString()));
                i++;
            }
            return r;
        }

        static void AddSpace(List<Tok> r)
        {
            if (r.Count > 0 && r[r.Count - 1].K != TK.Space) r.Add(new Tok(TK.Space, " "));
        }

        /// <summary>Splits a batch at top-level semicolons and at lines holding only GO.</summary>
        public static List<List<Tok>> SplitStatements(string batch)
        {
            var lines = batch.Replace("\r\n", "\n").Split('\n');
            var text = new StringBuilder();
            // GO lines are turned into statement breaks here, unlike SQL Server, which does not
            // treat GO as T-SQL and fails on it. In SQL Server, GO is a batch separator that only
            // client tools such as sqlcmd split on.
            foreach (var line in lines)
                text.Append(line.Trim().Equals("GO", StringComparison.OrdinalIgnoreCase) ? ";" : line).Append('\n');
            var all = Tokenize(text.ToString());
            var res = new List<List<Tok>>();
            var cur = new List<Tok>();
            int depth = 0;
            foreach (var t in all)
            {
                if (t.K == TK.Sym && t.T == "(") depth++;
                if (t.K == TK.Sym && t.T == ")") depth--;
                if (t.K == TK.Sym && t.T == ";" && depth <= 0) { Flush(res, cur); cur = new List<Tok>(); depth = 0; continue; }
                cur.Add(t);
            }
            Flush(res, cur);
            return res;
        }

        static void Flush(List<List<Tok>> res, List<Tok> cur)
        {
            while (cur.Count > 0 && cur[0].K == TK.Space) cur.RemoveAt(0);
            while (cur.Count > 0 && cur[cur.Count - 1].K == TK.Space) cur.RemoveAt(cur.Count - 1);
            if (cur.Count > 0) res.Add(cur);
        }

        /// <summary>The tokens without spaces.</summary>
        public static List<Tok> Sig(IEnumerable<Tok> toks) => toks.Where(t => t.K != TK.Space).ToList();

        public static string Render(IEnumerable<Tok> toks)
        {
            var sb = new StringBuilder();
            foreach (var t in toks) sb.Append(t.ToString());
            return sb.ToString().Trim();
        }

        /// <summary>Rewrites one ordinary statement (SELECT, INSERT, UPDATE, DELETE, ...) for SQLite.</summary>
        public static string Translate(List<Tok> stmt)
        {
            var r = new List<Tok>();
            string limit = null;
            for (int i = 0; i < stmt.Count; i++)
            {
                var t = stmt[i];
                int nx = NextSig(stmt, i);
                // schema prefixes: dbo.X, [dbo].[X], sys.X
                if (t.IsName && (Eq(t.T, "dbo") || Eq(t.T, "sys")) && nx >= 0 && stmt[nx].Is("."))
                {
                    i = nx;
                    int after = NextSig(stmt, i);
                    if (after >= 0) i = after - 1;
                    continue;
                }
                if (t.K == TK.Word && Eq(t.T, "INFORMATION_SCHEMA") && nx >= 0 && stmt[nx].Is("."))
                {
                    int v = NextSig(stmt, nx);
                    if (v >= 0 && stmt[v].IsName)
                    {
                        r.Add(new Tok(TK.Word, "INFORMATION_SCHEMA_" + stmt[v].T.ToUpperInvariant()));
                        i = v; continue;
                    }
                }
                if (t.K == TK.Var)
                {
                    if (Eq(t.T, "@@IDENTITY")) { r.Add(new Tok(TK.Word, "last_insert_rowid()")); continue; }
                    // @@ROWCOUNT becomes SQLite's changes(), which counts only rows changed by
                    // INSERT, UPDATE or DELETE, unlike SQL Server, where @@ROWCOUNT also gives the
                    // row count of the last SELECT.
                    if (Eq(t.T, "@@ROWCOUNT")) { r.Add(new Tok(TK.Word, "changes()")); continue; }
                    r.Add(new Tok(TK.Var, t.T.ToLowerInvariant()));
                    continue;
                }
                if (t.K == TK.Word && nx >= 0 && stmt[nx].Is("("))
                {
                    int close = NextSig(stmt, nx);
                    bool empty = close >= 0 && stmt[close].Is(")");
                    string fn = t.T.ToUpperInvariant();
                    if (empty && (fn == "SCOPE_IDENTITY" || fn == "IDENT_CURRENT")) { r.Add(new Tok(TK.Word, "last_insert_rowid()")); i = close; continue; }
                    // The current time comes back as SQLite text such as 2000-01-01 12:00:00.000,
                    // not as SQL Server's datetime type.
                    if (empty && (fn == "GETDATE" || fn == "SYSDATETIME" || fn == "CURRENT_TIMESTAMP")) { r.Add(new Tok(TK.Word, "strftime('%Y-%m-%d %H:%M:%f','now','localtime')")); i = close; continue; }
                    if (empty && (fn == "GETUTCDATE" || fn == "SYSUTCDATETIME")) { r.Add(new Tok(TK.Word, "strftime('%Y-%m-%d %H:%M:%f','now')")); i = close; continue; }
                    if (fn == "ISNULL") { r.Add(new Tok(TK.Word, "IFNULL")); continue; }
                    if (fn == "LEN") { r.Add(new Tok(TK.Word, "LENGTH")); continue; }
                }
                // SELECT [ALL|DISTINCT] TOP n / TOP (n)  ->  ... LIMIT n
                if (t.Is("TOP") && limit == null && PrevSigIsSelectHead(r))
                {
                    int a = nx;
                    if (a >= 0 && stmt[a].Is("("))
                    {
                        int v = NextSig(stmt, a), c = v >= 0 ? NextSig(stmt, v) : -1;
                        if (v >= 0 && c >= 0 && stmt[c].Is(")")) { limit = stmt[v].ToString(); i = c; continue; }
                    }
                    else if (a >= 0 && (stmt[a].K == TK.Num || stmt[a].K == TK.Var))
                    {
                        limit = stmt[a].K == TK.Var ? stmt[a].T.ToLowerInvariant() : stmt[a].T; i = a; continue;
                    }
                }
                r.Add(t);
            }
            string sql = Render(r);
            if (limit != null) sql += " LIMIT " + limit;
            return sql;
        }

        static bool PrevSigIsSelectHead(List<Tok> r)
        {
            for (int j = r.Count - 1; j >= 0; j--)
            {
                if (r[j].K == TK.Space) continue;
                if (r[j].Is("SELECT")) return true;
                if (r[j].Is("DISTINCT") || r[j].Is("ALL")) continue;
                return false;
            }
            return false;
        }

        /// <summary>CREATE TABLE name ( defs ) with T-SQL column and table constraints, for SQLite.</summary>
        public static string TranslateCreateTable(List<Tok> stmt)
        {
            var sig = Sig(stmt);
            int open = sig.FindIndex(t => t.Is("("));
            if (open < 0) throw new SqlError(102, "Incorrect syntax near '" + Render(stmt) + "'.");
            int close = MatchParen(sig, open);
            var head = Translate(Spaced(sig.GetRange(0, open)));
            var defs = SplitTopLevel(sig.GetRange(open + 1, close - open - 1));
            string identityCol = null;
            var outDefs = new List<string>();
            foreach (var d in defs)
            {
                if (d.Count == 0) continue;
                if (d[0].Is("CONSTRAINT") || d[0].Is("PRIMARY") || d[0].Is("UNIQUE") || d[0].Is("FOREIGN") || d[0].Is("CHECK"))
                {
                    outDefs.Add(TableConstraint(d, ref identityCol));
                    continue;
                }
                outDefs.Add(ColumnDef(d, ref identityCol));
            }
            outDefs.RemoveAll(x => x == null);
            return head + " (" + string.Join(", ", outDefs) + ")";
        }

        static string TableConstraint(List<Tok> d, ref string identityCol)
        {
            var keep = StripIndexOptions(d);
            int pk = keep.FindIndex(t => t.Is("PRIMARY"));
            if (pk >= 0 && identityCol != null)
            {
                int o = keep.FindIndex(t => t.Is("("));
                var cols = o >= 0 ? keep.Skip(o + 1).Where(t => t.IsName && !t.Is("ASC") && !t.Is("DESC")).ToList() : new List<Tok>();
                if (cols.Count == 1 && Eq(cols[0].T, identityCol)) return null;   // already the rowid key
            }
            return Translate(Spaced(keep));
        }

        /// <summary>column type [constraints]; char and uniqueidentifier columns compare case-insensitively
        /// (the server's default collation), IDENTITY becomes SQLite's autoincrementing rowid key.</summary>
        public static string ColumnDef(List<Tok> d, ref string identityCol)
        {
            var name = d[0];
            int i = 1;
            var type = new List<Tok>();
            if (i < d.Count && d[i].IsName && !IsConstraintWord(d[i]))
            {
                type.Add(d[i++]);
                if (i < d.Count && d[i].Is("("))
                {
                    int c = MatchParen(d, i);
                    var args = d.GetRange(i, c - i + 1);
                    if (!args.Any(t => t.Is("MAX"))) type.AddRange(args);
                    i = c + 1;
                }
            }
            var rest = StripIndexOptions(d.GetRange(i, d.Count - i));
            string typeName = type.Count > 0 ? type[0].T.ToUpperInvariant() : "";
            int idn = rest.FindIndex(t => t.Is("IDENTITY"));
            var sb = new StringBuilder(new Tok(TK.Ident, name.T).ToString());
            if (idn >= 0)
            {
                int end = idn + 1;
                if (end < rest.Count && rest[end].Is("(")) end = MatchParen(rest, end) + 1;
                // Removing the IDENTITY token and its parenthesised arguments discards the seed
                // and increment. IDENTITY(100,5) then numbers rows from 1 up by 1 through SQLite's
                // AUTOINCREMENT, unlike SQL Server, which starts at 100 and steps by 5.
                rest.RemoveRange(idn, end - idn);
                int pk = rest.FindIndex(t => t.Is("PRIMARY"));
                if (pk >= 0) rest.RemoveRange(pk, Math.Min(2, rest.Count - pk));
                identityCol = name.T;
                sb.Append(" INTEGER PRIMARY KEY AUTOINCREMENT");
            }
            else if (type.Count > 0)
            {
                sb.Append(' ').Append(Render(Spaced(type)));
            }
            int col = rest.FindIndex(t => t.Is("COLLATE"));
            if (col >= 0)
            {
                bool ci = col + 1 < rest.Count && rest[col + 1].T.IndexOf("_CI", StringComparison.OrdinalIgnoreCase) >= 0;
                rest.RemoveRange(col, Math.Min(2, rest.Count - col));
                if (ci) sb.Append(" COLLATE NOCASE");
            }
            else if (IsCharType(typeName) || typeName == "UNIQUEIDENTIFIER")
            {
                sb.Append(" COLLATE NOCASE");
            }
            rest.RemoveAll(t => t.Is("ROWGUIDCOL") || t.Is("SPARSE"));
            if (rest.Count > 0) sb.Append(' ').Append(Translate(Spaced(rest)));
            return sb.ToString();
        }

        static bool IsConstraintWord(Tok t) =>
            t.Is("NOT") || t.Is("NULL") || t.Is("DEFAULT") || t.Is("PRIMARY") || t.Is("UNIQUE") || t.Is("CONSTRAINT") || t.Is("IDENTITY") || t.Is("CHECK");

        public static bool IsCharType(string upper) =>
            upper == "TEXT" || upper == "NTEXT" || upper == "VARCHAR" || upper == "NVARCHAR" || upper == "CHAR" || upper == "NCHAR" || upper == "SYSNAME" || upper == "XML";

        /// <summary>Drops CLUSTERED/NONCLUSTERED, WITH (...) index options and ON [filegroup].</summary>
        static List<Tok> StripIndexOptions(List<Tok> d)
        {
            var r = new List<Tok>();
            for (int i = 0; i < d.Count; i++)
            {
                if (d[i].Is("CLUSTERED") || d[i].Is("NONCLUSTERED")) continue;
                if ((d[i].Is("WITH") || d[i].Is("ON")) && i + 1 < d.Count && (d[i + 1].Is("(") || d[i].Is("ON")))
                {
                    if (d[i].Is("ON")) { i++; continue; }
                    i = MatchParen(d, i + 1);
                    continue;
                }
                r.Add(d[i]);
            }
            return r;
        }

        /// <summary>Puts a space between significant tokens so they render as separate words.</summary>
        public static List<Tok> Spaced(IEnumerable<Tok> sig)
        {
            var r = new List<Tok>();
            foreach (var t in sig)
            {
                if (r.Count > 0) r.Add(new Tok(TK.Space, " "));
                r.Add(t);
            }
            return r;
        }

        public static List<List<Tok>> SplitTopLevel(List<Tok> sig)
        {
            var res = new List<List<Tok>>();
            var cur = new List<Tok>();
            int depth = 0;
            foreach (var t in sig)
            {
                if (t.Is("(")) depth++;
                if (t.Is(")")) depth--;
                if (t.Is(",") && depth == 0) { res.Add(cur); cur = new List<Tok>(); continue; }
                cur.Add(t);
            }
            res.Add(cur);
            return res;
        }

        public static int MatchParen(List<Tok> toks, int open)
        {
            int depth = 0;
            for (int i = open; i < toks.Count; i++)
            {
                if (toks[i].Is("(")) depth++;
                if (toks[i].Is(")") && --depth == 0) return i;
            }
            throw new SqlError(102, "Incorrect syntax: unbalanced parentheses.");
        }

        public static int NextSig(List<Tok> toks, int i)
        {
            for (int j = i + 1; j < toks.Count; j++) if (toks[j].K != TK.Space) return j;
            return -1;
        }

        public static bool Eq(string a, string b) => string.Equals(a, b, StringComparison.OrdinalIgnoreCase);

        /// <summary>Splits a possibly bracketed multi-part name ("dbo.[T].[C]") into its parts.</summary>
        public static List<string> NameParts(string name)
        {
            var parts = new List<string>();
            foreach (var t in Sig(Tokenize(name)))
                if (t.IsName) parts.Add(t.T);
            return parts;
        }

        public static string Quote(string ident) => new Tok(TK.Ident, ident).ToString();
    }
}
