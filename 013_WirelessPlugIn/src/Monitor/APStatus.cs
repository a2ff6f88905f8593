using System.Data;
using System.Linq;
using WirelessPlugIn.Common;

namespace WirelessPlugIn.Monitor
{
    /// <summary>
    /// All AP status: every access point the switches manage, or only those of the model the tree names.
    /// </summary>
    public class AllAPStatus : DeviceView
    {
        public AllAPStatus() : this(null) { }

        public AllAPStatus(string model)
        {
            DataTable table = NewTable("Switch", "MAC Address", "IP Address", "Status", "AP", "Location", "Software Version", "Type");
            Read(delegate
            {
                foreach (Device device in Device.Switches())
                {
                    ApEntity status = Oids.GetApStatusEntity(device.Model);
                    // The named model's own fields (GetApEntity) where the tree names one; without one, the
                    // type is the access point's hardware type from the status table.
                    ApEntity own = model == null ? status : Oids.GetApEntity(model);
                    AddRows(table, device.Reader(), new[] { status.MacAddress, status.IP, status.Status, own.APName, own.Location, own.FirmwareVersion, model == null ? status.APName : own.Type }, device.Model);
                }
                foreach (DataRow row in table.Rows.Cast<DataRow>().Where(r => model != null && (string)r["Type"] != model).ToList())
                {
                    table.Rows.Remove(row);
                }
                AddGrid(table);
            });
        }
    }

    /// <summary>
    /// Managed AP status: the managed access points' table.
    /// </summary>
    public class ManagedAPStatus : DeviceView
    {
        public ManagedAPStatus()
        {
            DataTable table = NewTable("Switch", "MAC Address", "Location", "Switch Port", "IP Address", "Software Version", "Age", "Status",
                "Configuration Status", "Profile", "Switch IP Address", "Radio", "Channel", "Authenticated Clients", "Hardware Type");
            Read(delegate
            {
                foreach (Device device in Device.Switches())
                {
                    ApEntity ap = Oids.GetApStatusEntity(device.Model);
                    AddRows(table, device.Reader(), new[] { ap.MacAddress, ap.Location, ap.SwitchPort, ap.IP, ap.FirmwareVersion, ap.Age, ap.Status,
                        ap.ConfigurationStatus, ap.ProfileName, ap.SwitchIP, ap.Radiooid, ap.Channeloid, ap.AuthenticatedClientsoid, ap.APName }, device.Model);
                }
                AddGrid(table);
            });
        }
    }

    /// <summary>
    /// Associated client status: the clients' table with their transmit data rates.
    /// </summary>
    public class AssociatedClientStatus : DeviceView
    {
        public AssociatedClientStatus()
        {
            DataTable table = NewTable("Switch", "IP Address", "Client MAC Address", "AP MAC Address", "SSID", "Tunnel IP Address", "Location",
                "Channel", "Radio", "Encryption", "Status", "Tx Data Rate (Mbps)");
            Read(delegate
            {
                foreach (Device device in Device.Switches())
                {
                    ClientEntity c = Oids.GetClientEntity(device.Model);
                    string txRate = Oids.GetSwitchEntityGlobal(device.Model).AssociatedClientTxDataRateOid;
                    AddRows(table, device.Reader(), new[] { c.IpAddress, c.ClientMacAddress, c.ApMacAddress, c.SSID, c.TunnelIPAddress, c.Location,
                        c.Channel, c.Radio, c.EncryptionProtocol, c.Status, txRate }, device.Model);
                }
                AddGrid(table);
            });
        }
    }
}
