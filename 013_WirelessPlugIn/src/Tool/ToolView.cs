using System.Linq;
using System.Reflection;
using System.Threading;
using System.Windows.Forms;
using WirelessPlugIn.Common;

namespace WirelessPlugIn.Tool
{
    /// <summary>
    /// What the tool views share: a grid of devices with a "check all" header cell, the fields of the
    /// operation, and a button that runs it on each checked device and shows its status.
    /// </summary>
    public abstract class ToolView : DeviceView
    {
        public Button Start { get; private set; }

        protected void AddFields(string[] labels, TextBox[] boxes, string action)
        {
            var fields = new TableLayoutPanel { Dock = DockStyle.Top, ColumnCount = 2, AutoSize = true };
            for (int i = 0; i < labels.Length; i++)
            {
                fields.Controls.Add(new Label { Text = labels[i], AutoSize = true, Anchor = AnchorStyles.Left });
                boxes[i].Width = 200;
                fields.Controls.Add(boxes[i]);
            }
            Start = new Button { Text = action, AutoSize = true };
            Start.Click += delegate { Read(RunChecked); };
            fields.Controls.Add(Start);
            Controls.Add(fields);
        }

        protected DatagridViewCheckBoxHeaderCell AddCheckGrid(params string[] headers)
        {
            Grid = new DataGridView { Dock = DockStyle.Fill, AllowUserToAddRows = false, RowHeadersVisible = false,
                AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.AllCells };
            var header = new DatagridViewCheckBoxHeaderCell();
            Grid.Columns.Add(new DataGridViewCheckBoxColumn { HeaderCell = header, Width = 40 });
            foreach (string h in headers) Grid.Columns.Add(h, h);
            foreach (DataGridViewColumn c in Grid.Columns.Cast<DataGridViewColumn>().Skip(1)) c.ReadOnly = true;
            // Mono's DataGridView does not hand a click on a column header to its header cell: pass it on.
            MethodInfo click = typeof(DatagridViewCheckBoxHeaderCell).GetMethod("OnMouseClick", BindingFlags.Instance | BindingFlags.NonPublic);
            Grid.ColumnHeaderMouseClick += (s, e) => { if (e.ColumnIndex == 0) click.Invoke(header, new object[] { e }); };
            Controls.Add(Grid);
            Grid.BringToFront();
            return header;
        }

        /// <summary>A grid of the switches of the setting "Switches" with their name and status.</summary>
        protected DatagridViewCheckBoxHeaderCell AddSwitches()
        {
            DatagridViewCheckBoxHeaderCell header = AddCheckGrid("Switch", "Name", "Address", "Status");
            foreach (Device device in Device.Switches())
            {
                string name = device.Reader().Get(Oids.GetSwitchEntity(device.Model).SysName);
                Grid.Rows[Grid.Rows.Add(false, device.Model, name, device.Host + ":" + device.Port, "")].Tag = device;
            }
            return header;
        }

        /// <summary>The "check all" header cell's handler: every row takes its state.</summary>
        protected void CheckAll(bool state)
        {
            foreach (DataGridViewRow row in Grid.Rows) row.Cells[0].Value = state;
        }

        private void RunChecked()
        {
            Grid.EndEdit();
            foreach (DataGridViewRow row in Grid.Rows)
            {
                if (true.Equals(row.Cells[0].Value)) row.Cells[row.Cells.Count - 1].Value = Run(row);
            }
            Grid.AutoResizeColumn(Grid.Columns.Count - 1);
        }

        /// <summary>Sets the operation's values on the row's device, starts it, and returns its final status.</summary>
        protected abstract string Run(DataGridViewRow row);

        /// <summary>Reads the status until it tells of an end (done, success or failure), for ten seconds at most.</summary>
        protected static string Poll(Device device, string statusOid)
        {
            string status = "";
            for (int i = 0; i < 50; i++)
            {
                status = device.Reader().Get(statusOid);
                string s = status.ToLowerInvariant();
                if (s.Contains("complete") || s.Contains("success") || s.Contains("fail")) break;
                Thread.Sleep(200);
            }
            return status;
        }
    }
}
