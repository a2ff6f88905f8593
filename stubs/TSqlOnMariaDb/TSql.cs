// Part of the SQL Server stand-in (see TSqlProvider.cs): the rewriting of T-SQL into MariaDB's SQL.
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.Linq;
using System.Text;
using System.Text.RegularExpressions;
using MySqlConnector;

namespace TSqlOnMariaDb
{
    public static class TSql
    {
        /// <summary>
        /// Rewrites the T-SQL constructs the pages use. String literals are set aside first and put back
        /// unchanged, but for dates written month/day/year, which become year-month-day. The server runs with
        /// lower_case_table_names=1, so names keep their case.
        /// </summary>
        public static string Rewrite(string sql)
        {
            var literals = new List<string>();
            string masked = Mask(sql, literals);
            var result = new StringBuilder();
            foreach (string statement in Statements(masked))
            {
                string s = statement.Trim();
                Match exec = Regex.Match(s, @"^\s*exec(?:ute)?\s+(?:dbo\.)?(\w+)\s*(.*?)\s*$", RegexOptions.IgnoreCase | RegexOptions.Singleline);
                if (exec.Success)
                {
                    s = "CALL " + exec.Groups[1].Value + "(" + exec.Groups[2].Value + ")";
                    Match first = Regex.Match(exec.Groups[2].Value, "^\u0001(\\d+)\u0001");
                    if (exec.Groups[1].Value.Equals("p_page_split", StringComparison.OrdinalIgnoreCase) && first.Success)
                    {
                        // The paged query travels as a literal: rewrite the T-SQL inside it too.
                        int i = int.Parse(first.Groups[1].Value);
                        string inner = literals[i].Substring(1, literals[i].Length - 2).Replace("''", "'");
                        literals[i] = "'" + Rewrite(inner).TrimEnd(';', '\n').Replace("'", "''") + "'";
                    }
                }
                result.Append(Code(s)).Append(";\n");
            }
            for (int i = 0; i < literals.Count; i++) literals[i] = UsDate(literals[i]);
            return Regex.Replace(result.ToString(), "\u0001(\\d+)\u0001", m => literals[int.Parse(m.Groups[1].Value)]);
        }

        private static string Code(string code)
        {
            // The sessions on a database, the caller's own last.
            code = Regex.Replace(code, "^select\\s+spid\\s+from\\s+master\\.\\.sysprocesses\\s+where\\s+dbid\\s*=\\s*db_id\\s*\\(\\s*(\u0001\\d+\u0001)\\s*\\)\\s*$",
                "SELECT ID AS spid FROM information_schema.PROCESSLIST WHERE DB = $1 ORDER BY ID = CONNECTION_ID(), ID", RegexOptions.IgnoreCase);
            code = Regex.Replace(code, @"\[(\w+)\]", "`$1`");
            code = Regex.Replace(code, @"\bdbo\.", "", RegexOptions.IgnoreCase);
            code = Regex.Replace(code, @"\bgetdate\s*\(\s*\)", "NOW()", RegexOptions.IgnoreCase);
            code = Regex.Replace(code, @"\bisnull\s*\(", "IFNULL(", RegexOptions.IgnoreCase);
            code = Regex.Replace(code, @"@@identity|\bscope_identity\s*\(\s*\)", "LAST_INSERT_ID()", RegexOptions.IgnoreCase);
            // cast(0x… as nvarchar(n)) holds UTF-16 text; '…'+x+'…' joins strings.
            code = Regex.Replace(code, @"\bcast\s*\(\s*0x([0-9a-f]*)\s+as\s+nvarchar\s*(?:\(\s*\d+\s*\))?\s*\)", "CONVERT(CONVERT(X'$1' USING utf16le) USING utf8mb4)", RegexOptions.IgnoreCase);
            // top n: LIMIT n ends the SELECT that holds it, inside its parentheses where it is a subquery.
            var tops = new Regex(@"\btop\s+(\d+)\s+", RegexOptions.IgnoreCase);
            for (Match top = tops.Match(code); top.Success; top = tops.Match(code))
            {
                int end = top.Index + top.Length, depth = 0;
                for (; end < code.Length; end++)
                {
                    if (code[end] == '(') depth++;
                    else if (code[end] == ')' && depth-- == 0) break;
                }
                code = code.Substring(0, top.Index) + code.Substring(top.Index + top.Length, end - top.Index - top.Length).TrimEnd()
                    + " LIMIT " + top.Groups[1].Value + code.Substring(end);
            }
            // MariaDB takes a function's name only right before its '('.
            code = Regex.Replace(code, @"\b(sum|min|max|count|avg|year|month|day|convert|cast|replace|isnull|IFNULL|datediff|dateadd)\s+\(", "$1(", RegexOptions.IgnoreCase);
            code = Function(code, "convert", a => a.Count < 2 || a.Count > 3 || !Regex.IsMatch(a[0], @"^n?varchar", RegexOptions.IgnoreCase) ? null
                : a.Count == 3 && DateStyles.ContainsKey(a[2]) ? "DATE_FORMAT(" + a[1] + ",'" + DateStyles[a[2]] + "')"
                : "CAST(" + a[1] + " AS CHAR" + Regex.Match(a[0], @"\(\s*\d+\s*\)").Value + ")");
            // '…'+x+… joins strings: where a chain of + holds a literal or text, it becomes CONCAT.
            code = Regex.Replace(code, Operand + @"(?:\s*\+\s*" + Operand + ")+", m =>
            {
                var operands = Regex.Matches(m.Value, Operand).Cast<Match>().Select(o => o.Value).ToList();
                return operands.Any(o => Regex.IsMatch(o, @"^(\u0001\d+\u0001|CAST\(.*\bAS CHAR(\(\d+\))?\)|CONVERT\(CONVERT\(X'.*)$", RegexOptions.Singleline))
                    ? "CONCAT(" + string.Join(",", operands) + ")" : m.Value;
            });
            // The date 0 is 1900-01-01; milliseconds become microseconds.
            code = Function(code, "datediff", a => a.Count != 3 ? null : DateDiff(a[0].ToLowerInvariant(), Day0(a[1]), Day0(a[2])));
            code = Function(code, "dateadd", a => a.Count != 3 || !Units.ContainsKey(a[0].ToLowerInvariant()) ? null
                : "DATE_ADD(" + Day0(a[2]) + ", INTERVAL (" + a[1] + ")" + (a[0].ToLowerInvariant() == "ms" ? "*1000" : "") + " " + Units[a[0].ToLowerInvariant()] + ")");
            return code;
        }

        /// <summary>A literal, a name, or a call with its balanced parentheses.</summary>
        private const string Operand = @"(?:\u0001\d+\u0001|[\w.`]+(?:\s*\((?>[^()]+|\((?<d>)|\)(?<-d>))*(?(d)(?!))\))?)";

        private static readonly Dictionary<string, string> DateStyles = new Dictionary<string, string> { { "23", "%Y-%m-%d" }, { "111", "%Y/%m/%d" }, { "120", "%Y-%m-%d %H:%i:%s" } };

        private static readonly Dictionary<string, string> Units = new Dictionary<string, string>
        {
            { "d", "DAY" }, { "dd", "DAY" }, { "day", "DAY" }, { "m", "MONTH" }, { "mm", "MONTH" }, { "month", "MONTH" },
            { "yy", "YEAR" }, { "yyyy", "YEAR" }, { "year", "YEAR" }, { "ms", "MICROSECOND" }
        };

        private static string Day0(string date) { return date.Trim() == "0" ? "DATE('1900-01-01')" : date; }

        /// <summary>datediff counts the boundaries crossed between a and b, as T-SQL does.</summary>
        private static string DateDiff(string unit, string a, string b)
        {
            switch (unit)
            {
                case "d": case "dd": case "day": return "DATEDIFF(" + b + ", " + a + ")";
                case "m": case "mm": case "month": return "((YEAR(" + b + ")*12+MONTH(" + b + "))-(YEAR(" + a + ")*12+MONTH(" + a + ")))";
                case "yy": case "yyyy": case "year": return "(YEAR(" + b + ")-YEAR(" + a + "))";
                default: return null;
            }
        }

        /// <summary>Replaces each call name(args) by what rewrite makes of its arguments (null keeps it).</summary>
        private static string Function(string code, string name, Func<List<string>, string> rewrite)
        {
            var m = Regex.Match(code, @"\b" + name + @"\s*\(", RegexOptions.IgnoreCase);
            while (m.Success)
            {
                int depth = 1, i = m.Index + m.Length, argStart = i;
                var args = new List<string>();
                for (; i < code.Length && depth > 0; i++)
                {
                    if (code[i] == '(') depth++;
                    else if (code[i] == ')') depth--;
                    if ((code[i] == ',' && depth == 1) || depth == 0)
                    {
                        args.Add(code.Substring(argStart, i - argStart).Trim());
                        argStart = i + 1;
                    }
                }
                string replacement = depth == 0 ? rewrite(args.Select(a => Function(a, name, rewrite)).ToList()) : null;
                if (replacement != null)
                {
                    code = code.Substring(0, m.Index) + replacement + code.Substring(i);
                    m = Regex.Match(code, @"\b" + name + @"\s*\(", RegexOptions.IgnoreCase);
                    continue;
                }
                m = m.NextMatch();
            }
            return code;
        }

        /// <summary>A literal that is a date as month/day/year (with a time or not) becomes year-month-day.</summary>
        private static string UsDate(string literal)
        {
            DateTime d;
            string text = literal.Substring(1, literal.Length - 2);
            if (!Regex.IsMatch(text, @"^\d{1,2}/\d{1,2}/\d{4}( \d{1,2}:\d{2}(:\d{2})?( ?[AP]M)?)?$")) return literal;
            return DateTime.TryParse(text, System.Globalization.CultureInfo.InvariantCulture, System.Globalization.DateTimeStyles.None, out d)
                ? "'" + d.ToString("yyyy-MM-dd HH:mm:ss") + "'" : literal;
        }

        /// <summary>Sets the string literals ('…' with '' inside) aside as \u0001n\u0001.</summary>
        private static string Mask(string sql, List<string> literals)
        {
            return Regex.Replace(sql, "N?'(?:[^']|'')*'", m =>
            {
                literals.Add(m.Value.StartsWith("N") ? m.Value.Substring(1) : m.Value);
                return "\u0001" + (literals.Count - 1) + "\u0001";
            });
        }

        /// <summary>
        /// The batch's statements: split at ';', and where a new SELECT, INSERT, UPDATE, DELETE or EXEC
        /// begins outside parentheses (T-SQL needs no separator), but for the SELECT of INSERT … SELECT
        /// and of UNION.
        /// </summary>
        private static List<string> Statements(string masked)
        {
            var parts = new List<string>();
            int depth = 0, start = 0;
            foreach (Match token in Regex.Matches(masked, @"\(|\)|;|\b(select|insert|update|delete|exec|execute)\b", RegexOptions.IgnoreCase))
            {
                string t = token.Value.ToLowerInvariant();
                if (t == "(") { depth++; continue; }
                if (t == ")") { depth--; continue; }
                if (depth != 0) continue;
                string current = masked.Substring(start, token.Index - start);
                bool boundary = t == ";";
                if (!boundary && current.Trim().Length > 0)
                {
                    string head = Regex.Match(current, @"^\s*(\w+)").Groups[1].Value.ToLowerInvariant();
                    string before = Regex.Match(current, @"(\w+)\s*$").Groups[1].Value.ToLowerInvariant();
                    boundary = !(t == "select" && ((head == "insert" && !Regex.IsMatch(current, @"\bvalues\b", RegexOptions.IgnoreCase)) || before == "union" || before == "all" || before == "exists"));
                }
                if (!boundary) continue;
                parts.Add(current);
                start = t == ";" ? token.Index + 1 : token.Index;
            }
            parts.Add(masked.Substring(start));
            return parts.FindAll(p => p.Trim().Length > 0);
        }

        public static bool IsBackupOrRestore(string sql)
        {
            return Regex.IsMatch(sql ?? "", @"^\s*(backup|restore)\s+database\b", RegexOptions.IgnoreCase);
        }

        /// <summary>The batch's statements, as written.</summary>
        public static List<string> Split(string sql)
        {
            var literals = new List<string>();
            return Statements(Mask(sql, literals)).Select(s => Regex.Replace(s, "\u0001(\\d+)\u0001", m => literals[int.Parse(m.Groups[1].Value)])).ToList();
        }

        /// <summary>
        /// BACKUP DATABASE name TO DISK='file' with mariadb-dump, RESTORE DATABASE name FROM DISK='file' by
        /// loading that file with mariadb.
        /// </summary>
        public static int BackupOrRestore(string sql, TSqlConnection connection)
        {
            Match m = Regex.Match(sql, @"^\s*(backup|restore)\s+database\s+\[?(\w+)\]?\s+(?:to|from)\s+disk\s*=\s*N?'([^']+)'", RegexOptions.IgnoreCase);
            if (!m.Success) throw new NotSupportedException("Not understood: " + sql);
            var cs = new MySqlConnectionStringBuilder(connection.Given);
            string args = string.Format("--host={0} --port={1} --user={2} --password={3} ", cs.Server, cs.Port, cs.UserID, cs.Password);
            bool backup = m.Groups[1].Value.ToLowerInvariant() == "backup";
            var psi = new ProcessStartInfo(backup ? "mariadb-dump" : "mariadb", args + (backup ? "--routines " : "") + m.Groups[2].Value)
            {
                UseShellExecute = false,
                RedirectStandardOutput = backup,
                RedirectStandardInput = !backup,
                RedirectStandardError = true,
            };
            using (Process p = Process.Start(psi))
            {
                if (backup)
                {
                    System.IO.File.WriteAllText(m.Groups[3].Value, p.StandardOutput.ReadToEnd());
                }
                else
                {
                    p.StandardInput.Write(System.IO.File.ReadAllText(m.Groups[3].Value));
                    p.StandardInput.Close();
                }
                string error = p.StandardError.ReadToEnd();
                p.WaitForExit();
                if (p.ExitCode != 0) throw new InvalidOperationException(error);
            }
            return 1;
        }
    }
}
