// Stand-in for an SNMP library: no SNMP package is served here. A small SNMP v2c client over UDP with
// only what 013_WirelessPlugIn calls: GET, a table walk by GETNEXT, and SET.
using System;
using System.Collections.Generic;
using System.Net;
using System.Net.Sockets;

namespace Snmp
{
    public class SnmpClient
    {
        private readonly IPEndPoint agent;
        private readonly string community;
        private static int requestId = Environment.TickCount & 0x7FFF;

        /// <summary>Milliseconds to wait for an answer; a silent agent gives a TimeoutException.</summary>
        public int Timeout = 2000;

        public SnmpClient(string host, int port, string community)
        {
            agent = new IPEndPoint(IPAddress.Parse(host), port);
            this.community = community;
        }

        /// <summary>The value of one OID as text; an OID the agent does not hold gives "".</summary>
        public string Get(string oid)
        {
            Variable v = Request(PduType.Get, new Variable { Oid = oid });
            return v.IsError ? "" : v.ToString();
        }

        /// <summary>Every (OID, value) below the given column or subtree, in the agent's order.</summary>
        public List<KeyValuePair<string, string>> Walk(string oid)
        {
            var rows = new List<KeyValuePair<string, string>>();
            string current = oid;
            while (true)
            {
                Variable v = Request(PduType.GetNext, new Variable { Oid = current });
                if (v.IsError || !v.Oid.StartsWith(oid + ".")) return rows;
                rows.Add(new KeyValuePair<string, string>(v.Oid, v.ToString()));
                current = v.Oid;
            }
        }

        /// <summary>Sets an OID: an int is sent as INTEGER, an IPAddress as IpAddress, anything else as OCTET STRING.</summary>
        public void Set(string oid, object value)
        {
            Variable v;
            if (value is int) v = new Variable(oid, Variable.Integer, Ber.EncodeInteger((int)value));
            else if (value is IPAddress) v = new Variable(oid, Variable.IpAddress, ((IPAddress)value).GetAddressBytes());
            else v = Variable.FromText(oid, "STRING", Convert.ToString(value));
            Request(PduType.Set, v);
        }

        private Variable Request(PduType type, Variable variable)
        {
            var request = new Message { Community = community, Type = type, RequestId = ++requestId };
            request.Variables.Add(variable);
            byte[] packet = request.Encode();
            using (var udp = new UdpClient(agent.AddressFamily))
            {
                udp.Client.ReceiveTimeout = Timeout;
                udp.Send(packet, packet.Length, agent);
                while (true)
                {
                    IPEndPoint from = null;
                    byte[] answer;
                    try
                    {
                        answer = udp.Receive(ref from);
                    }
                    catch (SocketException ex)
                    {
                        throw new TimeoutException("The switch at " + agent + " does not answer.", ex);
                    }
                    Message response = Message.Decode(answer);
                    if (response.RequestId != request.RequestId) continue;
                    if (response.ErrorStatus != 0)
                    {
                        throw new InvalidOperationException("The switch refused " + type + " " + variable.Oid + " (error " + response.ErrorStatus + ").");
                    }
                    return response.Variables[0];
                }
            }
        }
    }
}
