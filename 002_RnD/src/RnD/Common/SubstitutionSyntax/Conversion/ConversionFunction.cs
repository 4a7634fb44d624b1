namespace RnD.Common.SubstitutionSyntax.Conversion
{
    /// <summary>
    /// Conversion functions that substitution syntax can name.
    /// </summary>
    public enum ConversionFunction
    {
        /// <summary>
        /// Converts the specified value to decimal number representation (scientific notation of double number).
        /// </summary>
        ToDecimal
    }
}
