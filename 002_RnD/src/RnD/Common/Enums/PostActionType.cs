namespace RnD.Common.Enums
{
    /// <summary>
    /// Defines types of post actions in parameter and method definitions.
    /// </summary>
    public enum PostActionType
    {
        /// <summary>
        /// Each member is a separate bit, so values can be combined with bitwise OR; Default, zero,
        /// means no bit is set. For example Validation | Format gives 0x5.
        /// </summary>
        Default = 0x0,
        Validation = 0x1,
        PostAction = 0x2,
        Format = 0x4,
        Calculation = 0x8,
        SimpleCalculation = 0x10,
        MeasurementRanges = 0x20,
        QuantityCalculation = 0x40
    }
}
