namespace RnD.Common.Enums
{
    /// <summary>
    /// BOM Action Types
    /// </summary>
    public enum BomActionType
    {
        /// <summary>
        /// Header cell edit
        /// </summary>
        BomHeaderCellEdit = 0,

        /// <summary>
        /// Item cell edit
        /// </summary>
        BomItemCellEdit = 1,

        /// <summary>
        /// Add Bom item
        /// </summary>
        AddBomItem = 2,

        /// <summary>
        /// Remove Bom item
        /// </summary>
        RemoveBomItem = 3,

        /// <summary>
        /// Change Item order
        /// </summary>
        BomItemOrderChange = 4
    }
}
