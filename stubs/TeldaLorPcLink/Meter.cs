// Stand-in for the meter maker's device library (and the meter), written for this project.
// Records are the elements of the meter file's User elements: element name = record class name,
// attributes = property names.
using System;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Xml.Linq;
using TeldaLor.PcLink.Connection;
using TeldaLor.PcLink.Exceptions;
using TeldaLor.PcLink.Meter.Record;

namespace TeldaLor.PcLink.Meter
{
    public class MeterInfo { public string ProjectNo { get; set; } public string SubModel { get; set; } }

    /// <summary>
    /// A meter on a connection. Every operation but Connect and Disconnect needs the connection
    /// open and throws an IOException otherwise.
    /// </summary>
    public abstract class AbstractMeter
    {
        private const string DateFormat = "yyyy-MM-ddTHH:mm:ss";
        private readonly AbstractConnection conn;

        protected AbstractMeter(AbstractConnection conn) { this.conn = conn; }

        /// <summary>The four ints are the real library's timing and retry settings; the stand-in ignores them.</summary>
        protected AbstractMeter(AbstractConnection conn, int a, int b, int c, int d) : this(conn) { }

        public bool Connect() => conn.ConnectMeter();

        public void Disconnect() { try { conn?.DisconnectMeter(); } catch { } }

        private protected XElement Root() => conn != null && conn.IsOpen ? MeterFile.Load().Root : throw new IOException("The connection is not open.");

        private static DateTime Date(string s) => DateTime.ParseExact(s, DateFormat, CultureInfo.InvariantCulture);

        public MeterInfo GetMeterInfo()
        {
            XElement m = Root();
            return new MeterInfo { ProjectNo = (string)m.Attribute("ProjectNo") ?? "", SubModel = (string)m.Attribute("SubModel") ?? "" };
        }

        /// <summary>CurrentUser (0) is the file's CurrentUser attribute (default 1).</summary>
        private static XElement User(XElement meter, MeterUserNo user)
        {
            int no = user == MeterUserNo.CurrentUser ? (int?)meter.Attribute("CurrentUser") ?? 1 : (int)user;
            return meter.Elements("User").FirstOrDefault(u => (int?)u.Attribute("No") == no);
        }

        /// <summary>Newest first; equal times keep file order.</summary>
        private static XElement[] Records(XElement meter, MeterUserNo user) =>
            (User(meter, user) ?? new XElement("User")).Elements()
                .OrderByDescending(r => (string)r.Attribute("MeasureDateTime") is string s ? Date(s) : DateTime.MinValue).ToArray();

        public int GetRecordAmount(MeterUserNo user) => Records(Root(), user).Length;

        /// <summary>The record at index (0 = newest), or null where there is none.</summary>
        public virtual object GetRecord(int index, MeterUserNo user)
        {
            XElement[] records = Records(Root(), user);
            return index >= 0 && index < records.Length ? Build(records[index]) : null;
        }

        public object GetMemoryData(int index, int userNo) => GetRecord(index, (MeterUserNo)userNo);

        /// <summary>Makes a record object from its element: element name = class, attributes = properties.</summary>
        private static object Build(XElement e)
        {
            Type t = typeof(BloodGlucose).Assembly.GetType(typeof(BloodGlucose).Namespace + "." + e.Name.LocalName)
                ?? throw new InvalidDataException("Unknown record " + e.Name);
            object record = Activator.CreateInstance(t);
            foreach (XAttribute a in e.Attributes())
            {
                var p = t.GetProperty(a.Name.LocalName) ?? throw new InvalidDataException("Unknown attribute " + a.Name);
                Type pt = p.PropertyType;
                p.SetValue(record, pt.IsEnum ? Enum.Parse(pt, a.Value) : pt == typeof(DateTime) ? Date(a.Value)
                    : Convert.ChangeType(a.Value, pt, CultureInfo.InvariantCulture));
            }
            return record;
        }

        public void ClearAllRecords(MeterUserNo user)
        {
            XElement m = Root();
            User(m, user)?.Elements().Remove();
            MeterFile.Save(m.Document);
        }

        public void SetDateTime(DateTime dateTime)
        {
            XElement m = Root();
            m.SetAttributeValue("Clock", dateTime.ToString(DateFormat, CultureInfo.InvariantCulture));
            MeterFile.Save(m.Document);
        }
    }

    /// <summary>Generic glucose-family meter: marks records against its Spec limits and keeps target ranges.</summary>
    public class GenBgmMeter : AbstractMeter
    {
        public GenBgmMeter(AbstractConnection conn) : base(conn) { }
        public GenBgmMeter(AbstractConnection conn, int a, int b, int c, int d) : base(conn, a, b, c, d) { }

        // Measuring spec limits; 0 = not set.
        public int SpecGlucoseLow { get; set; } public int SpecGlucoseHigh { get; set; }
        public int SpecKetoneLow { get; set; } public int SpecKetoneHigh { get; set; }
        public int SpecCHOLLow { get; set; } public int SpecCHOLHigh { get; set; }
        public int SpecUALow { get; set; } public int SpecUAHigh { get; set; }
        public int SpecLACLow { get; set; } public int SpecLACHigh { get; set; }
        public int SpecHbLow { get; set; } public int SpecHbHigh { get; set; }
        public int SpecHCTLow { get; set; } public int SpecHCTHigh { get; set; }

        public override object GetRecord(int index, MeterUserNo user)
        {
            object o = base.GetRecord(index, user);
            if (o is BloodGlucose g) g.MeasuredStatus = Mark(g.BloodPara2, g.Value);
            else if (o is BloodGlucose2in1 g2) g2.MeasuredStatus = Mark(g2.BloodPara2, g2.Glucose);
            return o;
        }

        private MeasuredStatusEnum Mark(BloodParameter2 para, double value)
        {
            int low = 0, high = 0;
            switch (para)
            {
                case BloodParameter2.Glucose: low = SpecGlucoseLow; high = SpecGlucoseHigh; break;
                case BloodParameter2.Ketone: low = SpecKetoneLow; high = SpecKetoneHigh; break;
                case BloodParameter2.CHOL: low = SpecCHOLLow; high = SpecCHOLHigh; break;
                case BloodParameter2.UA: low = SpecUALow; high = SpecUAHigh; break;
                case BloodParameter2.Lactate: low = SpecLACLow; high = SpecLACHigh; break;
                case BloodParameter2.HB: low = SpecHbLow; high = SpecHbHigh; break;
                case BloodParameter2.HCT: low = SpecHCTLow; high = SpecHCTHigh; break;
            }
            return low != 0 && value < low ? MeasuredStatusEnum.Low : high != 0 && value > high ? MeasuredStatusEnum.High : MeasuredStatusEnum.Normal;
        }

        /// <summary>The Target of that slot (null where none); NotSupportCommand where the meter has no Targets.</summary>
        private XElement Target(BloodParameter1 type, out XElement targets)
        {
            targets = Root().Element("Targets") ?? throw new NotSupportCommand();
            return targets.Elements("Target").FirstOrDefault(t => (BloodParameter1)Enum.Parse(typeof(BloodParameter1), (string)t.Attribute("Para1")) == type);
        }

        /// <summary>False where the meter has no range for that slot.</summary>
        public bool ReadBGTargetRange(BloodParameter1 type, ref int low, ref int high)
        {
            XElement t = Target(type, out _);
            if (t == null) return false;
            low = (int)t.Attribute("Low");
            high = (int)t.Attribute("High");
            return true;
        }

        public bool WriteBGTargetRange(BloodParameter1 type, int low, int high)
        {
            XElement t = Target(type, out XElement targets);
            if (t == null) targets.Add(t = new XElement("Target", new XAttribute("Para1", type)));
            t.SetAttributeValue("Low", low);
            t.SetAttributeValue("High", high);
            MeterFile.Save(targets.Document);
            return true;
        }
    }

    /// <summary>Generic blood pressure meter.</summary>
    public class GenBpmMeter : AbstractMeter { public GenBpmMeter(AbstractConnection conn) : base(conn) { } }

    public class Td4243 : AbstractMeter { public Td4243(AbstractConnection conn, int a, int b, int c, int d) : base(conn) { } }
    public class Td4222 : AbstractMeter { public Td4222(AbstractConnection conn, int a, int b, int c, int d) : base(conn) { } }
    public class Td4227 : AbstractMeter { public Td4227(AbstractConnection conn, int a, int b, int c, int d) : base(conn) { } }
    public class Td3018_527 : AbstractMeter { public Td3018_527(AbstractConnection conn, int a, int b, int c, int d) : base(conn) { } }

    public static class MeterManager
    {
        /// <summary>
        /// Opens the connection and returns its meter: a GenBgmMeter for a ProjectNo starting with
        /// "4", else a GenBpmMeter. Throws where no meter answers.
        /// </summary>
        public static AbstractMeter GetConnectedMeter(AbstractConnection conn)
        {
            var bgm = new GenBgmMeter(conn);
            if (!bgm.Connect()) throw new IOException("No meter answers on this connection.");
            return bgm.GetMeterInfo().ProjectNo.StartsWith("4") ? bgm : (AbstractMeter)new GenBpmMeter(conn);
        }
    }
}

namespace TeldaLor.PcLink.Meter.Record
{
    public class Td3213 : AbstractMeter { public Td3213(AbstractConnection conn, int a, int b, int c, int d) : base(conn) { } }
}
