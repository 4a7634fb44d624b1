namespace RnD.Common.Enums
{
    /// <summary>
    /// Defines levels in a PPSG hierarchy.
    /// </summary>
    public enum PPSGLevel
    {
        /// <summary>
        /// RawMaterial is zero, so an unset level reads as raw material.
        /// </summary>
        RawMaterial,
        Intermediate,
        /// <summary>
        /// Levels of a nutritional calculation (020).
        /// </summary>
        IncludeChildrenOfSelectedSpecificationOnly,
        IncludeFirstLevelOnly
    }

}
