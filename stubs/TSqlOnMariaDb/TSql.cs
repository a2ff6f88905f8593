// Part of the SQL Server stand-in (see TSqlProvider.cs): the rewriting of T-SQL into MariaDB's SQL.
using System;
using System.Diagnostics;
using System.Text;
using System.Text.RegularExpressions;
using MySqlConnector;

namespace TSqlOnMariaDb
{
    public static class TSql
    {
        /// <summary>
        /// Rewrites the T-SQL constructs the pages use; string literals are left as they are. The server
        /// runs with lower_case_table_names=1, so names keep their case.
        /// </summary>
        public static string Rewrite(string sql, TSqlConnection connection = null)
        {
            var result = new StringBuilder();
            foreach (string statement in Statements(sql))
            {
                string s = statement;
                Match exec = Regex.Match(s, @"^\s*exec(?:ute)?\s+(?:dbo\.)?(\w+)\s*(.*?)\s*;?\s*$", RegexOptions.IgnoreCase | RegexOptions.Singleline);
                if (exec.Success)
                {
                    s = "CALL " + exec.Groups[1].Value + "(" + exec.Groups[2].Value + ")";
                }
                result.Append(OutsideLiterals(s, Code)).Append(";\n");
            }
            return result.ToString();
        }

        private static string Code(string code)
        {
            code = Regex.Replace(code, @"\[(\w+)\]", "`$1`");
            code = Regex.Replace(code, @"\bdbo\.", "", RegexOptions.IgnoreCase);
            code = Regex.Replace(code, @"\bgetdate\s*\(\s*\)", "NOW()", RegexOptions.IgnoreCase);
            code = Regex.Replace(code, @"\bisnull\s*\(", "IFNULL(", RegexOptions.IgnoreCase);
            code = Regex.Replace(code, @"@@identity|\bscope_identity\s*\(\s*\)", "LAST_INSERT_ID()", RegexOptions.IgnoreCase);
            code = Regex.Replace(code, @"\bconvert\s*\(\s*n?varchar\s*(?:\(\s*\d+\s*\))?\s*,\s*([^,()]+(?:\([^()]*\))?)\s*,\s*(23|111|120)\s*\)", m =>
                "DATE_FORMAT(" + m.Groups[1].Value + ",'" + (m.Groups[2].Value == "23" ? "%Y-%m-%d" : m.Groups[2].Value == "111" ? "%Y/%m/%d" : "%Y-%m-%d %H:%i:%s") + "')",
                RegexOptions.IgnoreCase);
            return code;
        }

        /// <summary>Applies rewrite to the text between string literals ('…' with '' inside).</summary>
        private static string OutsideLiterals(string sql, Func<string, string> rewrite)
        {
            var result = new StringBuilder();
            int start = 0;
            for (int i = 0; i < sql.Length; i++)
            {
                if (sql[i] != '\'') continue;
                result.Append(rewrite(sql.Substring(start, i - start)));
                int end = i + 1;
                while (end < sql.Length && !(sql[end] == '\'' && (end + 1 >= sql.Length || sql[end + 1] != '\''))) end += sql[end] == '\'' ? 2 : 1;
                result.Append(sql, i, Math.Min(end + 1, sql.Length) - i);
                i = end;
                start = end + 1;
            }
            if (start < sql.Length) result.Append(rewrite(sql.Substring(start)));
            return result.ToString();
        }

        /// <summary>The batch's statements, split at ';' outside string literals.</summary>
        private static string[] Statements(string sql)
        {
            var parts = new System.Collections.Generic.List<string>();
            var current = new StringBuilder();
            bool literal = false;
            foreach (char c in sql)
            {
                if (c == '\'') literal = !literal;
                if (c == ';' && !literal)
                {
                    parts.Add(current.ToString());
                    current.Clear();
                    continue;
                }
                current.Append(c);
            }
            parts.Add(current.ToString());
            return parts.FindAll(p => p.Trim().Length > 0).ToArray();
        }

        public static bool IsBackupOrRestore(string sql)
        {
            return Regex.IsMatch(sql ?? "", @"^\s*(backup|restore)\s+database\b", RegexOptions.IgnoreCase);
        }

        /// <summary>
        /// BACKUP DATABASE name TO DISK='file' with mariadb-dump, RESTORE DATABASE name FROM DISK='file' by
        /// loading that file with mariadb.
        /// </summary>
        public static int BackupOrRestore(string sql, TSqlConnection connection)
        {
            Match m = Regex.Match(sql, @"^\s*(backup|restore)\s+database\s+\[?(\w+)\]?\s+(?:to|from)\s+disk\s*=\s*N?'([^']+)'", RegexOptions.IgnoreCase);
            if (!m.Success) throw new NotSupportedException("Not understood: " + sql);
            var cs = new MySqlConnectionStringBuilder(connection.ConnectionString);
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
