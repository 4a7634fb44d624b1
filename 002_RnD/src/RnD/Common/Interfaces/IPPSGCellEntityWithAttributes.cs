namespace RnD.Common.Interfaces
{
    /// <summary>
    /// String value together with an internal format attribute.
    /// </summary>
    public interface IPPSGCellEntityWithAttributes
    {
        string VALUE_S { get; set; }

        /// <summary>
        /// Contains the value of the attribute APP_INTERNAL_FORMAT
        /// </summary>
        string InternalFormat { get; set; }
    }
}
