/*
 * In-memory table model that TextFileReader fills: a name, a list of columns and a list of rows.
 * AddRow puts each value into its column's Cells and into the new row's Cells at the same
 * position. Columns must be added before any row, and every row must match the column count.
 * ToString and ToString1 both write a name line, a header line and one line per row; ToString uses
 * tab between fields and ToString1 uses a separator the caller chooses.
 */
using System;
using System.Collections.Generic;
using System.Text;

namespace HydroLib.Data
{
    /// <summary>
    /// 文本文件中的表。
    /// </summary>
    public class TextTable
    {
        private string name;
        private List<TextTableColumn> columns;
        private List<TextTableRow> rows;

        /// <summary>
        /// TextTable构造函数。
        /// </summary>
        public TextTable()
        {
            // The parameterless constructor starts with an empty name rather than null, so the
            // first output line is blank until Name is set.
            name = string.Empty;
            columns = new List<TextTableColumn>();
            rows = new List<TextTableRow>();
        }

        /// <summary>
        /// TextTable构造函数。
        /// </summary>
        /// <param name="name">文本表名称</param>
        public TextTable(string name)
        {
            this.name = name;
            columns = new List<TextTableColumn>();
            rows = new List<TextTableRow>();
        }

        /// <summary>
        /// 文本表中的行。
        /// </summary>
        public List<TextTableRow> Rows
        {
            get { return rows; }
        }

        /// <summary>
        /// 文本表中的列。
        /// </summary>
        public List<TextTableColumn> Columns
        {
            get { return columns; }
        }

        /// <summary>
        /// 文本表名称。
        /// </summary>
        public string Name
        {
            get { return name; }
            set { name = value; }
        }

        /// <summary>
        /// 添加列。
        /// </summary>
        /// <param name="names">需要添加的列的列名</param>
        public void AddColumns(params string[] names)
        {
            // Null and empty arrays are rejected. Duplicate names are not checked, so two columns
            // may share a name.
            if (names == null)
            {
                throw new ArgumentNullException("names", "参数不能为空");
            }
            if (names.Length == 0)
            {
                throw new ArgumentException("请输入列名！");
            }
            for (int i = 0; i < names.Length; i++)
            {
                columns.Add(new TextTableColumn(names[i]));
            }
        }

        /// <summary>
        /// 添加行。
        /// </summary>
        /// <param name="values">行中的值</param>
        public void AddRow(params string[] values)
        {
            if (values == null)
            {
                throw new ArgumentNullException("values", "参数不能为空");
            }
            // Rows are refused until columns exist, because each value needs a column to receive
            // it.
            if (columns.Count == 0)
            {
                throw new InvalidOperationException("请先添加列！");
            }
            // Example: with three columns, AddRow("1", "2") throws before anything is added, so
            // the table is left unchanged.
            if (values.Length != columns.Count)
            {
                throw new InvalidOperationException("参数个数与列数不一致！");
            }
            TextTableRow row = new TextTableRow();
            for (int i = 0; i < columns.Count; i++)
            {
                // The cell is added to column i and to the row in the same order, so row.Cells[i]
                // always lines up with Columns[i].
                Cell cell = new Cell(values[i]);
                columns[i].Cells.Add(cell);
                row.Cells.Add(cell);
            }
            rows.Add(row);
        }

        /// <summary>
        /// 将文本表输出成文本字符串。
        /// </summary>
        /// <param name="separator">列间的分隔符</param>
        /// <returns>文本字符串</returns>
        public string ToString1(string separator)
        {
            StringBuilder sb = new StringBuilder();
            sb.AppendLine(name);
            // A table with no columns prints only its name line; AddRow ensures no rows can exist
            // in that case.
            if (columns.Count == 0)
            {
                return sb.ToString();
            }

            // The separator goes after every column name except the last, which ends with a
            // newline. For example, columns A and B with separator "," give "A,B".
            for (int i = 0; i < columns.Count; i++)
            {
                if (i != columns.Count - 1)
                {
                    sb.Append(columns[i].Name);
                    sb.Append(separator);
                }
                else
                {
                    sb.Append(columns[i].Name);
                    sb.Append(Environment.NewLine);
                    break;
                }
            }
            // Each row is written using its own cell count, which AddRow keeps equal to the column
            // count.
            foreach (TextTableRow ttr in rows)
            {
                for (int i = 0; i < ttr.Cells.Count; i++)
                {
                    if (i != ttr.Cells.Count - 1)
                    {
                        sb.Append(ttr.Cells[i].Value);
                        sb.Append(separator);
                    }
                    else
                    {
                        sb.Append(ttr.Cells[i].Value);
                        sb.Append(Environment.NewLine);
                        break;
                    }
                }
            }

            return sb.ToString();
        }

        /// <summary>
        /// 将本文本表对象转换成字符串类型。字符串类型的行列分隔符为Tab。
        /// </summary>
        /// <returns>转换后的文本字符串。</returns>
        public override string ToString()
        {
            // Uses the same layout as ToString1 with tab as the separator: the name line, then the
            // header line, then one line per row.
            StringBuilder sb = new StringBuilder();
            sb.AppendLine(name);
            if (columns.Count == 0)
            {
                return sb.ToString();
            }

            for (int i = 0; i < columns.Count; i++)
            {
                if (i != columns.Count - 1)
                {
                    sb.Append(columns[i].Name + '\t');
                }
                else
                {
                    sb.Append(columns[i].Name + Environment.NewLine);
                    break;
                }
            }
            foreach (TextTableRow ttr in rows)
            {
                for (int i = 0; i < ttr.Cells.Count; i++)
                {
                    if (i != ttr.Cells.Count - 1)
                    {
                        sb.Append(ttr.Cells[i].Value);
                        sb.Append('\t');
                    }
                    else
                    {
                        sb.Append(ttr.Cells[i].Value);
                        sb.Append(Environment.NewLine);
                        break;
                    }
                }
            }
            return sb.ToString();
        }
    }

    /// <summary>
    /// 文本文件中的列。
    /// </summary>
    public class TextTableColumn
    {
        private string name;
        private List<Cell> cells;

        /// <summary>
        /// TextTableColumn构造函数。
        /// </summary>
        public TextTableColumn()
        {
            name = string.Empty;
            cells = new List<Cell>();
        }

        /// <summary>
        /// TextTableColumn构造函数。
        /// </summary>
        /// <param name="name">列名。</param>
        public TextTableColumn(string name)
        {
            this.name = name;
            cells = new List<Cell>();
        }

        /// <summary>
        /// 列名。
        /// </summary>
        public string Name
        {
            get { return name; }
            set { name = value; }
        }

        /// <summary>
        /// 每一列的单元集合。
        /// </summary>
        public List<Cell> Cells
        {
            get { return cells; }
            set { cells = value; }
        }
    }

    /// <summary>
    /// 文本所在表中的行。
    /// </summary>
    public class TextTableRow
    {
        private List<Cell> cells;

        /// <summary>
        /// 行构造函数。
        /// </summary>
        public TextTableRow()
        {
            cells = new List<Cell>();
        }

        /// <summary>
        /// 每一行的Cell对象集合。
        /// </summary>
        public List<Cell> Cells
        {
            get { return cells; }
            set { cells = value; }
        }
    }
}
