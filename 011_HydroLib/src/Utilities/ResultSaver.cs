/*
 * Writes computed results to disk. SaveToCSV copies a DataGridView's header texts and cell values
 * into a list of string arrays, and GetStringBuilder then joins them with commas. SaveToTextFile
 * writes a string as is. Both open the file with append set to false, so an existing file is
 * overwritten.
 */
using System;
using System.Collections.Generic;
using System.Text;
using System.IO;
using System.Windows.Forms;

namespace HydroLib.Utilities
{
    /// <summary>
    /// 用以将计算结果保存成读文件格式，包括CSV格式和文本格式等。
    /// </summary>
    public class ResultSaver
    {
        /// <summary>
        /// 将计算结果保存成CSV格式文件。
        /// </summary>
        /// <param name="fileName">将要保存到的文件的名称及文件路径。</param>
        /// <param name="dgv">创建结果的DataGridView。</param>
        public static void SaveToCSV(string fileName, DataGridView dgv)
        {
            List<string[]> ls = new List<string[]>();
            // A grid with no rows returns before the file is opened, so no file is created or
            // overwritten.
            if (dgv.Rows.Count == 0)
            {
                return;
            }
            StringBuilder stringBuilder = new StringBuilder();
            StreamWriter sw = new StreamWriter(fileName, false, Encoding.Default);

            string[] temp = new string[dgv.ColumnCount];
            for (int i = 0; i < dgv.ColumnCount; i++)
            {
                // Placing each header at its DisplayIndex writes the columns in the order shown on
                // screen, not in their internal order.
                temp[dgv.Columns[i].DisplayIndex] = dgv.Columns[i].HeaderText;
            }
            ls.Add(temp);

            for (int i = 0; i < dgv.RowCount; i++)
            {
                temp = new string[dgv.ColumnCount];
                for (int j = 0; j < dgv.ColumnCount; j++)
                {
                    // Null cells are written as empty fields, so GetStringBuilder never receives a
                    // null string.
                    if (dgv.Rows[i].Cells[j].Value != null)
                    {
                        temp[dgv.Columns[j].DisplayIndex] = dgv.Rows[i].Cells[j].Value.ToString();
                    }
                    else
                    {
                        temp[dgv.Columns[j].DisplayIndex] = string.Empty;
                    }
                }
                ls.Add(temp);
            }

            GetStringBuilder(ls, stringBuilder);
            sw.Write(stringBuilder.ToString());

            sw.Close();
        }

        /// <summary>
        /// 将列表类型中的数据转换成StringBuilder类型数据，使用的分隔符为“,”（逗号）。
        /// </summary>
        /// <param name="strList">大小为n行m列的列表对象。</param>
        /// <param name="stringBuilder">输出结果。</param>
        private static void GetStringBuilder(List<string[]> strList, StringBuilder stringBuilder)
        {
            foreach (string[] strt in strList)
            {
                for (int i = 0; i < strt.Length; i++)
                {
                    // A field holding a comma or a quote is quoted, so the columns that follow it
                    // stay in place.
                    stringBuilder.Append(strt[i].IndexOfAny(new[] { ',', '"' }) < 0 ? strt[i] : "\"" + strt[i].Replace("\"", "\"\"") + "\"");
                    // Every field, including the last one, is followed by a comma, so each line
                    // ends with a separator.
                    stringBuilder.Append(",");
                }
                stringBuilder.Append(Environment.NewLine);
            }
        }

        /// <summary>
        /// 将文本类型数据保存成文本类型文件。
        /// </summary>
        /// <param name="fileName">将要保存到的文件的名称及文件路径。</param>
        /// <param name="Content">文本存储内容。</param>
        public static void SaveToTextFile(string fileName, string Content)
        {
            StreamWriter sw = new StreamWriter(fileName, false, Encoding.Default);
            sw.Write(Content);
            sw.Close();
        }
    }
}
