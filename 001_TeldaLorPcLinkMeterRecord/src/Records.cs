using System;

namespace TeldaLor.PcLink.Meter.Record
{
    /// <summary>
    /// One glucose-family reading (glucose, ketone, CHOL, UA, lactate, Hb or HCT by BloodPara2).
    /// </summary>
    public class BloodGlucose
    {
        public DateTime MeasureDateTime { get; set; }
        public BloodParameter1 BloodPara1 { get; set; }
        public BloodParameter2 BloodPara2 { get; set; }
        public MeasuredStatusEnum MeasuredStatus { get; set; }
        public double Value { get; set; }
    }

    /// <summary>
    /// One part of a two-part (2-in-1) reading; the second part has BloodPara1 = 3.
    /// Kept apart from BloodGlucose: callers tell them by type name.
    /// </summary>
    public class BloodGlucose2in1
    {
        public DateTime MeasureDateTime { get; set; }
        public BloodParameter1 BloodPara1 { get; set; }
        public BloodParameter2 BloodPara2 { get; set; }
        public MeasuredStatusEnum MeasuredStatus { get; set; }
        public double Glucose { get; set; }
    }

    /// <summary>
    /// One blood pressure reading (mmHg, pulse in bpm).
    /// </summary>
    public class BloodPressure
    {
        public DateTime MeasureDateTime { get; set; }
        public int Systolic { get; set; }
        public int Diastolic { get; set; }
        public int Pulse { get; set; }
    }

    /// <summary>
    /// One thermometer reading (°C).
    /// </summary>
    public class Temperature
    {
        public DateTime MeasureDateTime { get; set; }
        public TemperatureType ObjectType { get; set; }
        public double ObjectTemperature { get; set; }
        public double AmbientTemperature { get; set; }
    }
}
