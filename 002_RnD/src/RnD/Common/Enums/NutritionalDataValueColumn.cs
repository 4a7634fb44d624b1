namespace RnD.Common.Enums
{
    /// <summary>
    /// Enumerates nutritional data value columns.
    /// </summary>
    public enum NutritionalDataValueColumn
    {
        /// <summary>
        /// Values follow declaration order starting at LowLimit zero; inserting a member renumbers
        /// the ones after it.
        /// </summary>
        LowLimit,
        HighLimit,
        LowSpec,
        HighSpec,
        LowDeviation,
        HighDeviation,
        Target
    }
}
