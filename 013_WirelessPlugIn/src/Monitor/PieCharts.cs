/*
 * Builds two pie views from SNMP counts: access points by state summed over every switch, and
 * clients with one slice per switch. Each view reads inside DeviceView.Read and adds its chart
 * only after all switches have answered, so a timeout leaves the message without a chart.
 */
using System.Collections.Generic;
using System.Windows.Forms;
using WirelessPlugIn.Common;

namespace WirelessPlugIn.Monitor
{
    /// <summary>
    /// AP count: a pie of the access points over all switches, by state.
    /// </summary>
    public class APCountPieChart : DeviceView
    {
        public readonly PieChart Chart = new PieChart { Dock = DockStyle.Fill };

        public APCountPieChart()
        {
            Read(delegate
            {
                string[] names = { "Managed", "Discovered", "Connection Failed", "Rogue", "Standalone" };
                long[] counts = new long[names.Length];
                foreach (Device device in Device.Switches())
                {
                    SwitchEntity oid = Oids.GetSwitchEntityGlobal(device.Model);
                    Snmp.SnmpClient snmp = device.Reader();
                    // The order must match names: slice i gets count i, and its colour comes from
                    // its position.
                    string[] oids = { oid.ManagedAccessPoints, oid.DiscoveredAccessPoints, oid.ConnectionFailedAccessPoints, oid.RogueAccessPoints, oid.StandaloneAccessPoints };
                    // Unparsable replies count as 0, and an all-zero pie is drawn as a grey
                    // outline.
                    for (int i = 0; i < oids.Length; i++) counts[i] += Number(snmp.Get(oids[i]));
                }
                for (int i = 0; i < names.Length; i++) Chart.Slices.Add(new KeyValuePair<string, double>(names[i], counts[i]));
                Controls.Add(Chart);
            });
        }
    }

    /// <summary>
    /// Client count: a pie of the clients, one slice a switch.
    /// </summary>
    public class ClientBySwitchPieChart : DeviceView
    {
        public readonly PieChart Chart = new PieChart { Dock = DockStyle.Fill };

        public ClientBySwitchPieChart()
        {
            Read(delegate
            {
                foreach (Device device in Device.Switches())
                {
                    string clients = device.Reader().Get(Oids.GetSwitchClientSwitchReport(device.Model).TotalClients);
                    // Slices are labelled by model, so two switches of the same model give two
                    // slices with the same label.
                    Chart.Slices.Add(new KeyValuePair<string, double>(device.Model, Number(clients)));
                }
                Controls.Add(Chart);
            });
        }
    }
}
