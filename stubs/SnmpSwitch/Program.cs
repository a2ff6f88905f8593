// Stand-in for a wireless switch (the device 013_WirelessPlugIn manages over SNMP): an SNMP v2c agent
// on 127.0.0.1 that answers GET, GETNEXT and SET from a data file of OIDs and values, read again
// whenever the file changes. SETs are remembered (over the file's values) while it runs. A line
// "on-set START STATUS VALUE" makes a SET of START leave STATUS at VALUE from the next read of STATUS on,
// so a started transfer or save reads as done. Reads take the community "public", SETs "private";
// other requests get no answer.
// Usage: SnmpSwitch.exe [port (16161)] [data file (switch.data beside the program)]
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Net;
using System.Net.Sockets;
using Snmp;

static class Program
{
    static string dataFile;
    static DateTime loadedAt;
    static SortedDictionary<string, Variable> values;
    static readonly Dictionary<string, Variable> sets = new Dictionary<string, Variable>();
    static readonly Dictionary<string, string[]> onSet = new Dictionary<string, string[]>();
    static readonly Dictionary<string, string> pending = new Dictionary<string, string>();

    class OidOrder : IComparer<string> { public int Compare(string a, string b) { return Ber.CompareOids(a, b); } }

    static void Main(string[] args)
    {
        int port = args.Length > 0 ? int.Parse(args[0]) : 16161;
        dataFile = args.Length > 1 ? args[1] : Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "switch.data");
        using (var udp = new UdpClient(new IPEndPoint(IPAddress.Loopback, port)))
        {
            Console.WriteLine("SNMP stand-in switch on 127.0.0.1:{0}, data {1}", port, dataFile);
            while (true)
            {
                IPEndPoint from = null;
                byte[] packet = udp.Receive(ref from);
                try
                {
                    byte[] answer = Answer(Message.Decode(packet));
                    if (answer != null) udp.Send(answer, answer.Length, from);
                }
                catch (Exception ex)
                {
                    Console.WriteLine("bad request from {0}: {1}", from, ex.Message);
                }
            }
        }
    }

    static void Load()
    {
        DateTime stamp = File.GetLastWriteTimeUtc(dataFile);
        if (values != null && stamp == loadedAt) return;
        values = new SortedDictionary<string, Variable>(new OidOrder());
        onSet.Clear();
        foreach (string raw in File.ReadAllLines(dataFile))
        {
            string line = raw.Trim();
            if (line.Length == 0 || line.StartsWith("#")) continue;
            string[] f = line.Split(new[] { ' ', '\t' }, 3, StringSplitOptions.RemoveEmptyEntries);
            if (f[0] == "on-set")
            {
                string[] g = line.Split(new[] { ' ', '\t' }, 4, StringSplitOptions.RemoveEmptyEntries);
                onSet[g[1]] = new[] { g[2], g[3] };
                continue;
            }
            values[f[0]] = Variable.FromText(f[0], f[1], f.Length > 2 ? f[2] : "");
        }
        loadedAt = stamp;
    }

    static Variable Lookup(string oid)
    {
        string done;
        if (pending.TryGetValue(oid, out done))
        {
            pending.Remove(oid);
            Variable status = Lookup(oid);
            sets[oid] = new Variable(oid, status.Type, status.Type == Variable.Integer
                ? Ber.EncodeInteger(long.Parse(done)) : System.Text.Encoding.UTF8.GetBytes(done));
        }
        Variable v;
        if (sets.TryGetValue(oid, out v) || values.TryGetValue(oid, out v)) return v;
        return new Variable(oid, Variable.NoSuchObject, new byte[0]);
    }

    static byte[] Answer(Message request)
    {
        Load();
        bool write = request.Type == PduType.Set;
        if (request.Community != "private" && (write || request.Community != "public")) return null;
        var response = new Message { Community = request.Community, Type = PduType.Response, RequestId = request.RequestId };
        for (int i = 0; i < request.Variables.Count; i++)
        {
            Variable v = request.Variables[i];
            if (request.Type == PduType.Get)
            {
                response.Variables.Add(Lookup(v.Oid));
            }
            else if (request.Type == PduType.GetNext)
            {
                string next = values.Keys.Concat(sets.Keys).Where(k => Ber.CompareOids(k, v.Oid) > 0)
                    .OrderBy(k => k, new OidOrder()).FirstOrDefault();
                response.Variables.Add(next == null ? new Variable(v.Oid, Variable.EndOfMibView, new byte[0]) : Lookup(next));
            }
            else if (request.Type == PduType.Set)
            {
                if (!values.ContainsKey(v.Oid))
                {
                    response.ErrorStatus = 17; // notWritable
                    response.ErrorIndex = i + 1;
                    response.Variables.Add(v);
                    continue;
                }
                sets[v.Oid] = v;
                string[] rule;
                if (onSet.TryGetValue(v.Oid, out rule)) pending[rule[0]] = rule[1];
                response.Variables.Add(v);
            }
        }
        return response.Encode();
    }
}
