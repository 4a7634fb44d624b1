namespace RnD.Common.Enums
{
    /// <summary>
    /// Enumerates the types of measurement limit.
    /// </summary>
    public enum MeasurementLimit
    {
        /// <summary>
        /// Undefined is set to zero, so a default value means no limit kind; the others follow in
        /// order.
        /// </summary>
        Undefined = 0,
        ReliableResult,
        LowDetectionLimit,
        LowDeterminationLimit,
        HighDeterminationLimit,
        HighDetectionLimit
    }
}
