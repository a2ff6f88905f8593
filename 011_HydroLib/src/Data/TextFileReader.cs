/*
 * Parses a delimited text file into a list of TextTable objects, one table per block of lines.
 * Read walks the file line by line. A non-blank line becomes a table name. The next line becomes
 * either the column headers or, when its first field is numeric, the first data row under
 * generated column names. Later lines become rows until a blank or separator-only line ends the
 * block. IsInvalidDataLine decides what counts as blank in every one of these checks.
 */
using System;
using System.Collections.Generic;
using System.Text;
using System.IO;
using HydroLib.Utilities;

namespace HydroLib.Data
{
    /// <summary>
    /// 提供读取文本文件（用分隔符来分开不同项的文本文件类型）中数据的方法。
    /// </summary>
    public class TextFileReader
    {
        /// <summary>
        /// 给定一个文本文件，将文件的内容读取进来。
        /// </summary>
        /// <param name="fileName">文本文件的名称。</param>
        /// <param name="separator">分隔符。</param>
        /// <returns>TextTable对象列表。</returns>
        public static List<TextTable> Read(string fileName, params char[] separator)
        {
            List<TextTable> textTableList = new List<TextTable>();
            StreamReader sr = null;
            try
            {
                sr = new StreamReader(fileName, Encoding.Default);
                while (!sr.EndOfStream)
                {
                    string str = sr.ReadLine();
                    // Blank lines between blocks are skipped here, so any number of them may
                    // separate tables.
                    if (IsInvalidDataLine(str, separator))
                    {
                        continue;
                    }
                    TextTable tt = new TextTable();
                    tt.Name = str;
                    textTableList.Add(tt);
                    if (!sr.EndOfStream)
                    {
                        str = sr.ReadLine();
                        // A table without columns has only its name line before the blank line.
                        if (IsInvalidDataLine(str, separator))
                        {
                            continue;
                        }
                        string[] stringLine = str.Split(separator);
                        // A numeric first field means the block has no header row. For example,
                        // with separator ',' the line "1.5,2,3" gives columns 列1, 列2, 列3 and also
                        // becomes the first row.
                        if (Validation.IsNumeral(stringLine[0]))
                        {
                            string[] columnNames = new string[stringLine.Length];
                            for (int i = 0; i < stringLine.Length; i++)
                            {
                                columnNames[i] = "列" + Convert.ToString(i + 1);
                            }
                            tt.AddColumns(columnNames);
                            tt.AddRow(stringLine);
                        }
                        else
                        {
                            tt.AddColumns(stringLine);
                        }
                    }
                    while (!sr.EndOfStream)
                    {
                        str = sr.ReadLine();
                        if (str == string.Empty)
                        {
                            break;
                        }
                        if (IsInvalidDataLine(str, separator))
                        {
                            break;
                        }
                        // Each row must split into exactly as many fields as the table has
                        // columns. Otherwise AddRow throws, and the exception leaves Read after
                        // the finally block closes the reader.
                        tt.AddRow(str.Split(separator));
                    }
                }
            }
            catch
            {
                throw;
            }
            finally
            {
                // The finally block closes the reader on the normal path and also when opening the
                // file or adding a row throws.
                if (sr != null)
                {
                    sr.Close();
                }
            }
            return textTableList;
        }

        /// <summary>
        /// 判断文本文件一行内容是否有效。判断标准为先将该行文本用分隔符分开，然后根据得到的字符串数组判断是否存在非空字符串。
        /// 如果所有都是空字符串，则判定该行文本无效，返回真值。
        /// </summary>
        /// <param name="str">该行文本内容字符串。</param>
        /// <param name="separator">分隔符。</param>
        /// <returns>行内容无效则返回真值，反之返回假值。</returns>
        private static bool IsInvalidDataLine(string str, params char[] separator)
        {
            // Starts as invalid, so an empty string is invalid without being split. A line such as
            // ",,," with separator ',' splits into four empty strings and is also invalid.
            bool isInvalid = true;
            if (str != string.Empty)
            {
                string[] temp = str.Split(separator);
                foreach (string item in temp)
                {
                    if (item != string.Empty)
                    {
                        isInvalid = false;
                        break;
                    }
                }
            }
            return isInvalid;
        }
    }
}
