namespace RnD.Common.Enums
{
    /// <summary>
    /// Option that indicates the column attribute to configure.
    /// </summary>
    public enum ColumnConfigurationOption
    {
        /// <summary>
        /// The caption.
        /// </summary>
        Caption,

        /// <summary>
        /// The width.
        /// </summary>
        Width,

        /// <summary>
        /// If the column should be protected.
        /// </summary>
        Protected,

        /// <summary>
        /// If the column should be filterable.
        /// </summary>
        Filterable,

        /// <summary>
        /// If the column should be hidden.
        /// </summary>
        Hidden,

        /// <summary>
        /// If the column should be frozen.
        /// </summary>
        Frozen,

        /// <summary>
        /// The column alignment.
        /// </summary>
        Alignment,

        /// <summary>
        /// The column header alignment.
        /// </summary>
        HeaderAlignment,

        /// <summary>
        /// The column format.
        /// </summary>
        DisplayFormat,

        /// <summary>
        /// The column type.
        /// </summary>
        DisplayType,

        /// <summary>
        /// If the column should be sortable.
        /// </summary>
        Sort
    }
}
