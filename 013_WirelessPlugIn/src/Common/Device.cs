/*
 * Reads the switch list from application settings and hands out SNMP clients that use either the
 * read or the write community.
 */
using System.Collections.Generic;
using Snmp;

namespace WirelessPlugIn.Common
{
    /// <summary>
    /// A managed switch as the setting "Switches" lists it: model, address, port and communities.
    /// </summary>
    public class Device
    {
        public string Model;
        public string Host;
        public int Port;
        public string GetCommunity;
        public string SetCommunity;

        /// <summary>The switches of the setting "Switches" ("model,address,port,read,write;…").</summary>
        public static List<Device> Switches()
        {
            var devices = new List<Device>();
            string setting = System.Configuration.ConfigurationManager.AppSettings["Switches"] ?? "";
            foreach (string entry in setting.Split(';'))
            {
                string[] f = entry.Split(',');
                // Entries with fewer than five fields are skipped, including the empty one after a
                // trailing semicolon or an absent setting; extra fields are ignored.
                if (f.Length < 5) continue;
                // A non-numeric port makes int.Parse throw FormatException, which DeviceView.Read
                // shows as a message.
                devices.Add(new Device { Model = f[0].Trim(), Host = f[1].Trim(), Port = int.Parse(f[2]), GetCommunity = f[3].Trim(), SetCommunity = f[4].Trim() });
            }
            return devices;
        }

        public SnmpClient Reader() { return new SnmpClient(Host, Port, GetCommunity); }

        public SnmpClient Writer() { return new SnmpClient(Host, Port, SetCommunity); }
    }
}
