using System;
using System.Data;
using System.IO;
using System.Windows.Forms;
using Mono.Data.Sqlite;

namespace WindowsFormsApplication1
{
    /// <summary>
    /// The program's start hook and the path of its settings file (UserConfig.xml beside the program).
    /// </summary>
    static class Word
    {
        public static void Startup()
        {
        }

        public static string MyTestConfigPath
        {
            get { return Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "UserConfig.xml"); }
        }
    }

    /// <summary>
    /// 试卷操作：题库数据库（questions.db，SQLite）。UserConfig.OpenDatabase 指定文件，未指定时为程序目录下的 questions.db。
    /// </summary>
    public class Database
    {
        public string FileName
        {
            get { return UserConfig.OpenDatabase ?? Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "questions.db"); }
        }

        /// <summary>
        /// Runs a query whose values @p0, @p1 … are the given values, in order.
        /// </summary>
        public DataTable Query(string sql, params object[] values)
        {
            DataTable table = new DataTable();
            using (SqliteConnection connection = new SqliteConnection("Data Source=" + FileName))
            using (SqliteDataAdapter adapter = new SqliteDataAdapter(sql, connection))
            {
                for (int i = 0; i < values.Length; i++)
                {
                    adapter.SelectCommand.Parameters.AddWithValue("@p" + i, values[i]);
                }
                adapter.Fill(table);
            }
            return table;
        }
    }

    // Views that host an embedded Word window: a plain read-only text view here.
    public class Win1 : RichTextBox { }
    public class Win3 : RichTextBox { }
    public class Win4 : RichTextBox { }
    public class Win5 : RichTextBox { }
    public class Win8 : RichTextBox { }

    /// <summary>颜色按钮</summary>
    public class ColorPicker : Button { }

    // The statics that old_acctor_mc fills belong to the program's protection and stay empty here.
    static partial class UserRights { static void old_acctor_mc() { } }
    public partial class 注册 { static void old_acctor_mc() { } }
    public partial class 压缩数据库 { static void old_acctor_mc() { } }
    public partial class BatchExport { static void old_acctor_mc() { } }
}
