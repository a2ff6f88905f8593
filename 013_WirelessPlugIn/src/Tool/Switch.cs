/*
 * Three tool views that push settings to devices over SNMP using the write community. Each lays
 * out its text fields and button with AddFields and fills a checkable grid inside Read, so
 * unreachable switches show a message. Each overrides Run, which takes one grid row whose Tag
 * holds its Device, sends the SETs and returns what Poll reports from the status identifier.
 * Switch and SaveChanges list switches; APList lists each switch's access points.
 */
using System.Net;
using System.Windows.Forms;
using WirelessPlugIn.Common;

namespace WirelessPlugIn.Tool
{
    /// <summary>
    /// Download a file to switches: for the checked switches, set where the switch fetches the file from
    /// by TFTP, start the download and show its status until done.
    /// </summary>
    public class Switch : ToolView
    {
        public delegate void CheckBoxClickedHandler(bool state);

        /// <summary>
        /// These defaults are the values sent unless edited: Mode, AddressType and FileType are
        /// parsed as integers, and the rest are sent as text.
        /// </summary>
        public readonly TextBox Mode = new TextBox { Text = "1" }, ServerAddress = new TextBox(), AddressType = new TextBox { Text = "1" },
            Path = new TextBox { Text = "/" }, FileName = new TextBox(), FileType = new TextBox { Text = "2" }, User = new TextBox(), Password = new TextBox();

        public Switch()
        {
            AddFields(new[] { "Transfer Mode", "TFTP Server Address", "Address Type", "Path", "File Name", "File Type", "User", "Password" },
                new[] { Mode, ServerAddress, AddressType, Path, FileName, FileType, User, Password }, "Start Download");
            Read(delegate
            {
                // Header checkbox clicks are handled by CheckAll.
                AddSwitches().OnSwitchCheckBoxClicked += CheckAll;
            });
        }

        protected override string Run(DataGridViewRow row)
        {
            Device device = (Device)row.Tag;
            SwitchConfigureEntity oid = Oids.GetSwitchConfigureEntity(device.Model);
            // Every field is read before the first SET, so a field that is not taken sends nothing.
            int mode = int.Parse(Mode.Text), addressType = int.Parse(AddressType.Text), fileType = int.Parse(FileType.Text);
            // IPAddress.Parse throws FormatException on bad text, also before any SET.
            IPAddress server = IPAddress.Parse(ServerAddress.Text);
            Snmp.SnmpClient snmp = device.Writer();
            snmp.Set(oid.TransferDownloadMode, mode);
            snmp.Set(oid.ServerAddressType, addressType);
            snmp.Set(oid.ServerAddress, ServerAddress.Text);
            snmp.Set(oid.TransferDownloadServerIP, server);
            snmp.Set(oid.TransferDownloadPath, Path.Text);
            snmp.Set(oid.TransferFilePathName, FileName.Text);
            snmp.Set(oid.FileType, fileType);
            snmp.Set(oid.TransferDownloadUsername, User.Text);
            snmp.Set(oid.TransferDownloadPassword, Password.Text);
            // Start is set last so the switch already holds every download parameter when it
            // begins.
            snmp.Set(oid.TransferDownloadStart, 1);
            return Poll(device, oid.TransferDownloadStatus);
        }
    }

    /// <summary>
    /// Download software to access points: for the checked managed access points, set the code-download
    /// server, file, AP MAC address and group size, start, and show the status.
    /// </summary>
    public class APList : ToolView
    {
        public delegate void CheckBoxClickedHandler(bool state);

        public readonly TextBox ServerAddress = new TextBox(), FileName = new TextBox(), GroupSize = new TextBox { Text = "1" };

        public APList(Form3 form)
        {
            AddFields(new[] { "Code Download Server", "File Name", "Group Size" }, new[] { ServerAddress, FileName, GroupSize }, "Start Download");
            Read(delegate
            {
                DatagridViewCheckBoxHeaderCell header = AddCheckGrid("Switch", "AP MAC Address", "Location", "IP Address", "Status");
                header.OnAPCheckBoxClicked += CheckAll;
                foreach (Device device in Device.Switches())
                {
                    ApEntity ap = Oids.GetApStatusEntity(device.Model);
                    var rows = NewTable("MAC", "Location", "IP");
                    // No leading values are passed, so each row's columns are MAC, location and
                    // IP, in that order.
                    AddRows(rows, device.Reader(), new[] { ap.MacAddress, ap.Location, ap.IP });
                    foreach (System.Data.DataRow r in rows.Rows)
                    {
                        // The columns are checkbox, Switch, MAC, Location, IP and Status, so the
                        // MAC lands in cell 2, where Run reads it. Each row starts unchecked with
                        // an empty status, and its Tag keeps its switch for Run.
                        Grid.Rows[Grid.Rows.Add(false, device.Model, r[0], r[1], r[2], "")].Tag = device;
                    }
                }
            });
        }

        protected override string Run(DataGridViewRow row)
        {
            Device device = (Device)row.Tag;
            ApConfigureEntity oid = Oids.GetManagedApConfigureEntity(device.Model);
            // Both inputs are parsed before the first SET, so bad text sends nothing.
            IPAddress server = IPAddress.Parse(ServerAddress.Text);
            int groupSize = int.Parse(GroupSize.Text);
            Snmp.SnmpClient snmp = device.Writer();
            snmp.Set(oid.WsAPCodeDownloadServerIP, server);
            snmp.Set(oid.WsAPCodeDownloadFilename, FileName.Text);
            snmp.Set(oid.WsAPCodeDownloadMACAddress, (string)row.Cells[2].Value);
            snmp.Set(oid.WsAPCodeDownloadGroupSize, groupSize);
            // The download is started through the command identifier of the other entity, after
            // the server, file, MAC and group size are in place.
            snmp.Set(Oids.GetApConfigureEntity(device.Model).TftpCommand, 1);
            return Poll(device, oid.WsAPCodeDownloadStatus);
        }
    }

    /// <summary>
    /// Save changes: tell the checked switches to save their configuration and show the save status.
    /// </summary>
    public class SaveChanges : ToolView
    {
        public delegate void CheckBoxClickedHandler(bool state);

        public SaveChanges()
        {
            // There are no input fields: the view is just the switch grid and a Save button.
            AddFields(new string[0], new TextBox[0], "Save");
            Read(delegate
            {
                AddSwitches().OnSaveCheckBoxClicked += CheckAll;
            });
        }

        protected override string Run(DataGridViewRow row)
        {
            Device device = (Device)row.Tag;
            SwitchEntity oid = Oids.GetSaveInfo(device.Model);
            // One SET of 1 on the save identifier, then Poll on its save status.
            device.Writer().Set(oid.SaveChanges, 1);
            return Poll(device, oid.SaveStatus);
        }
    }
}
