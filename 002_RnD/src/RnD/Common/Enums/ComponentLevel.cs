namespace RnD.Common.Enums
{
    /// <summary>
    /// Defines the level of a component on a component list
    /// </summary>
    public enum ComponentLevel
    {
        /// <summary>
        /// RM
        /// </summary>
        RawMaterial,
        /// <summary>
        /// FG, IGW, FIB
        /// </summary>
        Intermediate
    }
}
