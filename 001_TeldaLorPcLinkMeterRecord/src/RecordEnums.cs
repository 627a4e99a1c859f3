namespace TeldaLor.PcLink.Meter.Record
{
    /// <summary>
    /// The slot of a glucose-family reading. A raw value of 3, which has no named member
    /// (cast it: (BloodParameter1)3), marks the second part of a two-part (2-in-1) reading.
    /// </summary>
    public enum BloodParameter1
    {
        /// <summary>
        /// General reading (no meal mark)
        /// </summary>
        Strip = 0,
        /// <summary>
        /// Fasting / before meal (AC)
        /// </summary>
        FastinAfterMeal = 1,
        /// <summary>
        /// After meal (PC)
        /// </summary>
        BeforePostMeal = 2,
    }

    /// <summary>
    /// Where a reading lies against the meter's measuring spec limits.
    /// </summary>
    public enum MeasuredStatusEnum
    {
        Normal = 0,
        /// <summary>
        /// Below the low spec limit
        /// </summary>
        Low = 1,
        /// <summary>
        /// Above the high spec limit
        /// </summary>
        High = 2,
    }
}
