namespace RnD.Common.Constants
{
    /// <summary>
    /// BOM custom element constants
    /// </summary>
    public static class Bom
    {
        /// <summary>
        /// BOM Info field min width
        /// </summary>
        public const int BomInfoFieldMinWidth = 600;
    }
}
