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
        Intermediate,
        /// <summary>
        /// Levels of a component declaration or group calculation (020).
        /// </summary>
        AllLevels,
        FirstLevelOnly,
        Finished,
        Ingredient,
        Tmc
    }
}
