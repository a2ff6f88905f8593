/*
 * Sums sixteen SNMP counters over every configured switch into a two-column Item/Value grid,
 * except WLAN utilization, which is averaged. Any timeout or bad setting aborts the whole read
 * through DeviceView.Read, leaving no grid.
 */
using System.Data;
using WirelessPlugIn.Common;

namespace WirelessPlugIn.Monitor
{
    /// <summary>
    /// Global status: the totals over all switches of access points, clients, WLAN use and traffic.
    /// </summary>
    public class GlobalOne : DeviceView
    {
        public GlobalOne(Form3 form)
        {
            DataTable table = NewTable("Item", "Value");
            Read(delegate
            {
                string[] names = { "Total Access Points", "Managed Access Points", "Discovered Access Points", "Connection Failed Access Points",
                    "Rogue Access Points", "Standalone Access Points", "Total Clients", "Authenticated Clients", "Detected Clients",
                    "WLAN Utilization (%)", "WLAN Bytes Transmitted", "WLAN Bytes Received", "WLAN Packets Transmitted", "WLAN Packets Received",
                    "WLAN Bytes Transmit Dropped", "WLAN Bytes Receive Dropped" };
                long[] totals = new long[names.Length];
                // Counts the switches read, as the divisor for utilization. For example, readings
                // of 30 and 50 from two switches give 80/2 = 40.0; with no switches every value is
                // a long 0.
                int switches = 0;
                foreach (Device device in Device.Switches())
                {
                    switches++;
                    SwitchEntity oid = Oids.GetSwitchEntityGlobal(device.Model);
                    // The identifiers must be listed in the same order as names, since totals are
                    // matched by index.
                    string[] oids = { oid.TotalAccessPoints, oid.ManagedAccessPoints, oid.DiscoveredAccessPoints, oid.ConnectionFailedAccessPoints,
                        oid.RogueAccessPoints, oid.StandaloneAccessPoints, oid.TotalClients, oid.AuthenticatedClients, oid.DetectedClients,
                        oid.WlanUtilization, oid.WlanBytesTransmitted, oid.WlanBytesReceived, oid.WlanPacketsTransmitted, oid.WlanPacketsReceived,
                        oid.WlanBytesTransmitDropped, oid.WlanBytesReceiveDropped };
                    Snmp.SnmpClient snmp = device.Reader();
                    // Replies that are not whole numbers count as 0 through Number.
                    for (int i = 0; i < oids.Length; i++) totals[i] += Number(snmp.Get(oids[i]));
                }
                // WLAN Utilization is a percentage: the mean over the switches; the others are sums.
                for (int i = 0; i < names.Length; i++) table.Rows.Add(names[i], i == 9 && switches > 0 ? (object)((double)totals[i] / switches) : totals[i]);
                AddGrid(table);
            });
        }
    }
}
