namespace TeldaLor.PcLink.Meter.Record
{
    public enum MeterUserNo
    {
        /// <summary>
        /// Zero selects the current user rather than a numbered slot.
        /// </summary>
        CurrentUser = 0,
        User1 = 1,
        User2 = 2,
        User3 = 3,
        User4 = 4,
    }

    /// <summary>
    /// 脈波心律狀態列舉（IHB Status）
    /// </summary>
    public enum IHBStatusEnum
    {
        /// <summary>
        /// 正常心率
        /// </summary>
        Normal = 0,
        /// <summary>
        /// 心跳過速或過緩
        /// </summary>
        TachycardiaOrBradycardia = 1,
        /// <summary>
        /// 心律不整
        /// </summary>
        VariedHeartRate = 2,
        /// <summary>
        /// 心房顫動
        /// </summary>
        AtrailFibrillation = 3,
    }


    /// <summary>
    /// Values are not contiguous: thermometer kinds sit at 60 and 61 while SPO2 and BW use 7 and 8,
    /// so map raw codes by value, not by position.
    /// </summary>
    public enum MeasurementType
    {
        /// <summary>
        /// 血糖
        /// </summary>
        BG = 1,
        /// <summary>
        /// 血壓
        /// </summary>
        BP = 2,
        /// <summary>
        /// Earphone Thermometer
        /// </summary>
        Ear = 60,
        /// <summary>
        /// Forehead Thermometer
        /// </summary>
        Forhead = 61,
        /// <summary>
        /// 脈搏血氧測量
        /// </summary>
        SPO2 = 7,
        /// <summary>
        /// 體重計
        /// </summary>
        BW = 8,
    }

    /// <summary>
    /// Codes are sparse, so a raw value outside this list still casts but matches no named member.
    /// </summary>
    public enum BloodParameter2
    {
        Glucose = 0,
        HCT = 6,
        Ketone = 7, // for Blood Gluocse Ketone Meter
        UA = 8, // Uric
        CHOL = 9, // CHOLESTEROL 總膽固醇
        HB = 11,
        Lactate = 12,
    }

    public enum WeightScaleGenderType
    {
        Female = 0,
        Male = 1,
        NotDefined = 2,
    }

    public enum TemperatureType
    {
        Ear = 0,
        Forehead = 1,
        Rectal = 2,
        Armpit = 3,
        ObjectSurface = 4,
        Room = 5,
    }

    public enum TimeExpEnum
    {
        /// <summary>
        /// Exp24 and Exp12 carry no explicit values, so they take 0 and 1 from their order;
        /// inserting a member before them shifts both.
        /// </summary>
        Exp24,
        Exp12,
    }


}
