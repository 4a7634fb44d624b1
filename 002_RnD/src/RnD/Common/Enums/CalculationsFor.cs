namespace RnD.Common.Enums
{
    /// <summary>
    /// Specifies what is to be recalculated in the
    /// Formula Workbench.
    /// </summary>
    public enum CalculationsFor
    {
        /// <summary>
        /// Material calculations.
        /// </summary>
        Material = 0,

        /// <summary>
        /// Parameter calculations.
        /// </summary>
        Parameters = 1,

        /// <summary>
        /// Calculated Parameter calculations.
        /// </summary>
        CalculatedParameters = 2,

        /// <summary>
        /// Price calculations.
        /// </summary>
        Prices = 3,

        /// <summary>
        /// Rolledup Components calculations.
        /// </summary>
        RolledupComponents = 4,
        Independent = 5,

        /// <summary>
        /// Everything: the material calculations and all that follows from them
        /// (the same value as Material).
        /// </summary>
        All = Material
    }
}
