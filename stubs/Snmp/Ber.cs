// Part of the SNMP stand-in (see SnmpClient.cs): the BER encoding of SNMP v2c messages.
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Text;

namespace Snmp
{
    /// <summary>PDU types of SNMP v2c.</summary>
    public enum PduType { Get = 0xA0, GetNext = 0xA1, Response = 0xA2, Set = 0xA3 }

    /// <summary>One variable binding: an OID and a typed value (BER tag and content).</summary>
    public class Variable
    {
        public const byte Integer = 0x02, OctetString = 0x04, Null = 0x05, ObjectId = 0x06, IpAddress = 0x40,
            Counter32 = 0x41, Gauge32 = 0x42, TimeTicks = 0x43, Counter64 = 0x46,
            NoSuchObject = 0x80, NoSuchInstance = 0x81, EndOfMibView = 0x82;

        public string Oid;
        public byte Type = Null;
        public byte[] Data = new byte[0];

        public Variable() { }
        public Variable(string oid, byte type, byte[] data) { Oid = oid; Type = type; Data = data; }

        /// <summary>Makes a value from its text, read as the type names: INTEGER, STRING, IPADDRESS, COUNTER, GAUGE, TIMETICKS.</summary>
        public static Variable FromText(string oid, string type, string text)
        {
            switch (type.ToUpperInvariant())
            {
                case "INTEGER": return new Variable(oid, Integer, Ber.EncodeInteger(long.Parse(text)));
                case "IPADDRESS": return new Variable(oid, IpAddress, text.Split('.').Select(byte.Parse).ToArray());
                case "COUNTER": return new Variable(oid, Counter32, Ber.EncodeUnsigned(ulong.Parse(text)));
                case "GAUGE": return new Variable(oid, Gauge32, Ber.EncodeUnsigned(ulong.Parse(text)));
                case "TIMETICKS": return new Variable(oid, TimeTicks, Ber.EncodeUnsigned(ulong.Parse(text)));
                default: return new Variable(oid, OctetString, Encoding.UTF8.GetBytes(text));
            }
        }

        public bool IsError { get { return Type == NoSuchObject || Type == NoSuchInstance || Type == EndOfMibView; } }

        /// <summary>The value as text: numbers in decimal, addresses dotted, strings as UTF-8.</summary>
        public override string ToString()
        {
            switch (Type)
            {
                case Integer: return Ber.DecodeInteger(Data).ToString();
                case Counter32: case Gauge32: case TimeTicks: case Counter64: return Ber.DecodeUnsigned(Data).ToString();
                case IpAddress: return string.Join(".", Data.Select(b => b.ToString()).ToArray());
                case OctetString: return Encoding.UTF8.GetString(Data);
                case ObjectId: return Ber.DecodeOid(Data);
                default: return "";
            }
        }
    }

    /// <summary>An SNMP v2c message: community, PDU type, request id, error status and index, bindings.</summary>
    public class Message
    {
        public string Community = "public";
        public PduType Type;
        public int RequestId;
        public int ErrorStatus;
        public int ErrorIndex;
        public List<Variable> Variables = new List<Variable>();

        public byte[] Encode()
        {
            var bindings = new MemoryStream();
            foreach (Variable v in Variables)
            {
                byte[] oid = Ber.Tlv(Variable.ObjectId, Ber.EncodeOid(v.Oid));
                byte[] value = Ber.Tlv(v.Type, v.Data);
                Ber.Write(bindings, Ber.Tlv(0x30, oid.Concat(value).ToArray()));
            }
            byte[] pdu = Ber.Tlv((byte)Type, Ber.Tlv(Variable.Integer, Ber.EncodeInteger(RequestId))
                .Concat(Ber.Tlv(Variable.Integer, Ber.EncodeInteger(ErrorStatus)))
                .Concat(Ber.Tlv(Variable.Integer, Ber.EncodeInteger(ErrorIndex)))
                .Concat(Ber.Tlv(0x30, bindings.ToArray())).ToArray());
            return Ber.Tlv(0x30, Ber.Tlv(Variable.Integer, Ber.EncodeInteger(1))
                .Concat(Ber.Tlv(Variable.OctetString, Encoding.UTF8.GetBytes(Community))).Concat(pdu).ToArray());
        }

        public static Message Decode(byte[] packet)
        {
            int pos = 0;
            byte[] message = Ber.Read(packet, ref pos, 0x30);
            pos = 0;
            // Only the version value 1, which SNMP v2c uses, is accepted. An SNMP v1 message
            // (version 0) or v3 message (version 3) throws here, so this decoder handles only v2c,
            // where an SNMP library that supports those versions would read them.
            if (Ber.DecodeInteger(Ber.Read(message, ref pos, Variable.Integer)) != 1)
            {
                throw new InvalidDataException("only SNMP v2c is understood");
            }
            var m = new Message { Community = Encoding.UTF8.GetString(Ber.Read(message, ref pos, Variable.OctetString)) };
            m.Type = (PduType)message[pos];
            byte[] pdu = Ber.Read(message, ref pos, message[pos]);
            pos = 0;
            m.RequestId = (int)Ber.DecodeInteger(Ber.Read(pdu, ref pos, Variable.Integer));
            m.ErrorStatus = (int)Ber.DecodeInteger(Ber.Read(pdu, ref pos, Variable.Integer));
            m.ErrorIndex = (int)Ber.DecodeInteger(Ber.Read(pdu, ref pos, Variable.Integer));
            byte[] bindings = Ber.Read(pdu, ref pos, 0x30);
            pos = 0;
            while (pos < bindings.Length)
            {
                byte[] binding = Ber.Read(bindings, ref pos, 0x30);
                int p = 0;
                var v = new Variable { Oid = Ber.DecodeOid(Ber.Read(binding, ref p, Variable.ObjectId)) };
                v.Type = binding[p];
                v.Data = Ber.Read(binding, ref p, v.Type);
                m.Variables.Add(v);
            }
            return m;
        }
    }

    /// <summary>Basic encoding rules: tag, length and content.</summary>
    public static class Ber
    {
        public static byte[] Tlv(byte tag, byte[] content)
        {
            var s = new MemoryStream();
            s.WriteByte(tag);
            if (content.Length < 128)
            {
                s.WriteByte((byte)content.Length);
            }
            else
            {
                byte[] length = BitConverter.GetBytes(content.Length).Reverse().SkipWhile(b => b == 0).ToArray();
                s.WriteByte((byte)(0x80 | length.Length));
                Write(s, length);
            }
            Write(s, content);
            return s.ToArray();
        }

        public static void Write(Stream s, byte[] bytes) { s.Write(bytes, 0, bytes.Length); }

        /// <summary>Reads the content of the element at pos, which must carry the given tag, and moves pos past it.</summary>
        public static byte[] Read(byte[] data, ref int pos, byte tag)
        {
            if (pos >= data.Length || data[pos] != tag)
            {
                throw new InvalidDataException("unexpected BER element");
            }
            int length = data[pos + 1];
            pos += 2;
            if ((length & 0x80) != 0)
            {
                int n = length & 0x7F;
                length = 0;
                for (int i = 0; i < n; i++) length = (length << 8) | data[pos++];
            }
            byte[] content = new byte[length];
            Array.Copy(data, pos, content, 0, length);
            pos += length;
            return content;
        }

        public static byte[] EncodeInteger(long value)
        {
            var bytes = new List<byte>();
            do
            {
                bytes.Insert(0, (byte)(value & 0xFF));
                value >>= 8;
            } while (!(value == 0 && (bytes[0] & 0x80) == 0) && !(value == -1 && (bytes[0] & 0x80) != 0));
            return bytes.ToArray();
        }

        public static long DecodeInteger(byte[] data)
        {
            long value = data.Length > 0 && (data[0] & 0x80) != 0 ? -1 : 0;
            foreach (byte b in data) value = (value << 8) | b;
            return value;
        }

        public static byte[] EncodeUnsigned(ulong value)
        {
            var bytes = new List<byte>();
            do
            {
                bytes.Insert(0, (byte)(value & 0xFF));
                value >>= 8;
            } while (value != 0);
            if ((bytes[0] & 0x80) != 0) bytes.Insert(0, 0);
            return bytes.ToArray();
        }

        public static ulong DecodeUnsigned(byte[] data)
        {
            ulong value = 0;
            foreach (byte b in data) value = (value << 8) | b;
            return value;
        }

        public static byte[] EncodeOid(string oid)
        {
            uint[] parts = oid.Trim('.').Split('.').Select(uint.Parse).ToArray();
            var bytes = new List<byte> { (byte)(parts[0] * 40 + parts[1]) };
            foreach (uint part in parts.Skip(2))
            {
                var sub = new List<byte> { (byte)(part & 0x7F) };
                for (uint rest = part >> 7; rest != 0; rest >>= 7) sub.Insert(0, (byte)(0x80 | (rest & 0x7F)));
                bytes.AddRange(sub);
            }
            return bytes.ToArray();
        }

        public static string DecodeOid(byte[] data)
        {
            var parts = new List<ulong> { (ulong)(data[0] / 40), (ulong)(data[0] % 40) };
            ulong value = 0;
            for (int i = 1; i < data.Length; i++)
            {
                value = (value << 7) | (ulong)(data[i] & 0x7F);
                if ((data[i] & 0x80) == 0)
                {
                    parts.Add(value);
                    value = 0;
                }
            }
            return string.Join(".", parts.Select(p => p.ToString()).ToArray());
        }

        /// <summary>Compares two OIDs arc by arc, as SNMP orders them.</summary>
        public static int CompareOids(string a, string b)
        {
            ulong[] x = a.Split('.').Select(ulong.Parse).ToArray(), y = b.Split('.').Select(ulong.Parse).ToArray();
            for (int i = 0; i < Math.Min(x.Length, y.Length); i++)
            {
                if (x[i] != y[i]) return x[i] < y[i] ? -1 : 1;
            }
            return x.Length.CompareTo(y.Length);
        }
    }
}
