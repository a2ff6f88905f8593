using System;
using System.Collections.Generic;
using System.Data;
using System.Drawing;
using System.Windows.Forms;
using Snmp;

namespace WirelessPlugIn.Common
{
    /// <summary>
    /// What the views that Form3 docks share: reading the switches of the setting "Switches" over SNMP,
    /// a grid of what was read, and a message instead of a failure when a switch does not answer.
    /// </summary>
    public class DeviceView : UserControl
    {
        /// <summary>The grid the view shows (null for the pie views).</summary>
        public DataGridView Grid { get; protected set; }

        /// <summary>The message shown when a switch does not answer (null otherwise).</summary>
        public Label Message { get; private set; }

        protected static readonly GetOid Oids = new GetOid();

        /// <summary>Runs read, or shows why the switch could not be read or a field not be taken.</summary>
        protected void Read(Action read)
        {
            if (Message != null) Message.Text = "";
            try
            {
                read();
            }
            catch (Exception ex) when (ex is TimeoutException || ex is FormatException)
            {
                if (Message == null)
                {
                    Message = new Label { Dock = DockStyle.Top, ForeColor = Color.DarkRed, Height = 30 };
                    Controls.Add(Message);
                }
                Message.Text = ex.Message;
            }
        }

        protected DataGridView AddGrid(DataTable table)
        {
            Grid = new DataGridView { DataSource = table, Dock = DockStyle.Fill, AllowUserToAddRows = false, ReadOnly = true,
                AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.AllCells, RowHeadersVisible = false };
            Controls.Add(Grid);
            return Grid;
        }

        /// <summary>
        /// A table whose columns are walked on the switch: one row per index found under the first column's OID.
        /// </summary>
        protected static void AddRows(DataTable table, SnmpClient snmp, IList<string> oids, params object[] leading)
        {
            var columns = new List<Dictionary<string, string>>();
            foreach (string oid in oids)
            {
                var column = new Dictionary<string, string>();
                if (!string.IsNullOrEmpty(oid))
                {
                    foreach (KeyValuePair<string, string> cell in snmp.Walk(oid)) column[cell.Key.Substring(oid.Length + 1)] = cell.Value;
                }
                columns.Add(column);
            }
            foreach (string index in columns[0].Keys)
            {
                var row = new List<object>(leading);
                foreach (Dictionary<string, string> column in columns)
                {
                    string value;
                    row.Add(column.TryGetValue(index, out value) ? value : "");
                }
                table.Rows.Add(row.ToArray());
            }
        }

        protected static DataTable NewTable(params string[] headers)
        {
            var table = new DataTable();
            foreach (string header in headers) table.Columns.Add(header);
            return table;
        }

        protected static long Number(string text)
        {
            long n;
            return long.TryParse(text, out n) ? n : 0;
        }
    }

    /// <summary>A pie drawn with GDI+: one slice a value, with its name and value beside it.</summary>
    public class PieChart : Control
    {
        public readonly List<KeyValuePair<string, double>> Slices = new List<KeyValuePair<string, double>>();
        private static readonly Color[] Colors = { Color.SteelBlue, Color.SeaGreen, Color.IndianRed, Color.Goldenrod, Color.MediumPurple, Color.Gray };

        public PieChart()
        {
            DoubleBuffered = true;
            BackColor = Color.White;
        }

        protected override void OnPaint(PaintEventArgs e)
        {
            base.OnPaint(e);
            double total = 0;
            foreach (KeyValuePair<string, double> s in Slices) total += s.Value;
            int d = Math.Max(10, Math.Min(Width / 2, Height) - 20);
            var pie = new Rectangle(10, 10, d, d);
            float start = -90;
            for (int i = 0; i < Slices.Count; i++)
            {
                using (var brush = new SolidBrush(Colors[i % Colors.Length]))
                {
                    float sweep = total > 0 ? (float)(360 * Slices[i].Value / total) : 0;
                    e.Graphics.FillPie(brush, pie, start, sweep);
                    start += sweep;
                    e.Graphics.FillRectangle(brush, d + 30, 14 + 20 * i, 12, 12);
                }
                e.Graphics.DrawString(Slices[i].Key + ": " + Slices[i].Value, Font, Brushes.Black, d + 48, 12 + 20 * i);
            }
            if (total == 0) e.Graphics.DrawEllipse(Pens.Gray, pie);
        }
    }
}
