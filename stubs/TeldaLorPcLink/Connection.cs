// Stand-in for the meter maker's device library (and the meter), written for this project.
// The one attached meter is the XML file named by the PCLINK_METER environment variable,
// read anew on every operation; unset or missing means nothing is plugged in.
using System;
using System.IO;
using System.Xml.Linq;

namespace TeldaLor.PcLink
{
    /// <summary>Reads and writes the stand-in meter's XML file.</summary>
    internal static class MeterFile
    {
        private static string FilePath => Environment.GetEnvironmentVariable("PCLINK_METER");

        /// <summary>The file, or null where no meter is plugged in.</summary>
        internal static XDocument TryLoad() => File.Exists(FilePath ?? "") ? XDocument.Load(FilePath) : null;

        internal static XDocument Load() => TryLoad() ?? throw new IOException("No meter is attached.");

        internal static void Save(XDocument doc) => doc.Save(FilePath);
    }
}

namespace TeldaLor.PcLink.Connection
{
    /// <summary>Baud0 means the rate is not known.</summary>
    public enum BaudRateType { Baud0, Baud9600, Baud19200, Baud38400, Baud57600, Baud115200 }

    /// <summary>
    /// A link to the meter. It opens only where the meter file's Attach element names the same
    /// kind, VID/PID or port, and baud rate.
    /// </summary>
    public abstract class AbstractConnection
    {
        private readonly string kind, address, baud;

        internal bool IsOpen { get; private set; }

        /// <param name="baud">null for a kind with no baud rate</param>
        private protected AbstractConnection(string kind, string address, BaudRateType? baud)
        {
            this.kind = kind;
            this.address = address;
            this.baud = baud == null ? null : baud == BaudRateType.Baud0 ? "?" : baud.ToString().Substring(4);
        }

        private protected static string Hid(ushort vid, ushort pid) => vid.ToString("X4") + ":" + pid.ToString("X4");

        private static bool Same(string a, string b) => string.Equals(a?.Trim(), b, StringComparison.OrdinalIgnoreCase);

        /// <summary>Opens the link; false where the meter is not attached this way.</summary>
        public bool ConnectMeter()
        {
            XElement a = MeterFile.TryLoad()?.Root?.Element("Attach");
            IsOpen = a != null && Same((string)a.Attribute("Kind"), kind)
                && Same(kind.EndsWith("HID") ? Hid(Convert.ToUInt16((string)a.Attribute("Vid"), 16), Convert.ToUInt16((string)a.Attribute("Pid"), 16)) : (string)a.Attribute("Port"), address)
                && (baud == null || Same((string)a.Attribute("Baud"), baud));
            return IsOpen;
        }

        /// <summary>Closes the link; never throws.</summary>
        public void DisconnectMeter() => IsOpen = false;

        /// <summary>Sends a command; the stand-in's reply is the command padded with zeros to replyLength.</summary>
        public byte[] SendAndReceive(byte[] command, int replyLength)
        {
            if (!IsOpen) throw new IOException("The connection is not open.");
            byte[] reply = new byte[replyLength];
            Array.Copy(command, reply, Math.Min(command.Length, replyLength));
            return reply;
        }
    }

    /// <summary>USB HID through a Silicon Labs bridge (Attach Kind="HID").</summary>
    public class SiliconLabHIDConnection : AbstractConnection { public SiliconLabHIDConnection(ushort vid, ushort pid, BaudRateType baud) : base("HID", Hid(vid, pid), baud) { } }

    /// <summary>USB HID through an ST chip (Attach Kind="STHID"), no baud rate.</summary>
    public class ST_HIDConnection : AbstractConnection { public ST_HIDConnection(ushort vid, ushort pid) : base("STHID", Hid(vid, pid), null) { } }

    /// <summary>Serial cable (Attach Kind="Cable").</summary>
    public class RS232Connection : AbstractConnection { public RS232Connection(string portName, BaudRateType baud) : base("Cable", portName, baud) { } }

    /// <summary>Bluetooth serial port (Attach Kind="Bluetooth").</summary>
    public class RS232Connection_forBT : AbstractConnection { public RS232Connection_forBT(string portName, BaudRateType baud) : base("Bluetooth", portName, baud) { } }

    /// <summary>Makes new connections, not yet opened.</summary>
    public static class ConnectionManager
    {
        public static SiliconLabHIDConnection CreateSiliconLabHIDConnection(ushort vid, ushort pid, BaudRateType baud) => new SiliconLabHIDConnection(vid, pid, baud);
        public static RS232Connection CreateRS232Connection(string portName, BaudRateType baud) => new RS232Connection(portName, baud);
        public static RS232Connection_forBT CreateBTRS232Connection(string portName, BaudRateType baud) => new RS232Connection_forBT(portName, baud);
    }
}
