namespace RnD.Common.Enums
{
    /// <summary>
    /// The type of keys which are used to identify in which context custom function should be executed
    /// </summary>
    public enum ContextKeyType
    {
        /// <summary>
        /// Sample Type
        /// </summary>
        SampleType,
        /// <summary>
        /// Attribute
        /// </summary>
        Attribute,
        /// <summary>
        /// Location;
        /// </summary>
        Location
    }
}
