using System.Data;
using WirelessPlugIn.Common;

namespace WirelessPlugIn.Monitor
{
    /// <summary>
    /// Switch status: each switch's identity and statistics, one row a switch.
    /// </summary>
    public class SwitchStatusOne : DeviceView
    {
        public SwitchStatusOne() : this(null) { }

        /// <summary>Only the switch of that model when model is given.</summary>
        protected SwitchStatusOne(string model)
        {
            DataTable table = NewTable("Switch", "Name", "Description", "Location", "Firmware", "Peer ID", "IP Address",
                "Access Points", "Managed APs", "Clients", "Authenticated Clients", "WLAN Utilization (%)");
            Read(delegate
            {
                foreach (Device device in Device.Switches())
                {
                    if (model != null && device.Model != model) continue;
                    SwitchEntity id = Oids.GetSwitchEntity(device.Model);
                    SwitchEntity stats = Oids.GetSwitchEntityStatics(device.Model);
                    Snmp.SnmpClient snmp = device.Reader();
                    table.Rows.Add(device.Model, snmp.Get(id.SysName), snmp.Get(id.SysDescription), snmp.Get(id.Location), snmp.Get(id.FirmwareVersion),
                        snmp.Get(id.PeerID), snmp.Get(stats.IpAddress), snmp.Get(stats.TotalAccessPoints), snmp.Get(stats.ManagedAccessPoints),
                        snmp.Get(stats.TotalClients), snmp.Get(stats.AuthenticatedClients), snmp.Get(stats.WlanUtilization));
                }
                AddGrid(table);
            });
        }
    }

    /// <summary>
    /// The tree's switch views: all switches ("Switch"), or the one the tree names ("DWS-4026").
    /// </summary>
    public class SwitchStatusTree : SwitchStatusOne
    {
        public SwitchStatusTree() : base(null) { }

        public SwitchStatusTree(string model) : base(model) { }
    }
}
