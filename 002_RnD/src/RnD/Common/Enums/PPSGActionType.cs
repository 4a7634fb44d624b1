namespace RnD.Common.Enums
{
    /// <summary>
    /// Enumerates the actions of a PPSG procedure.
    /// </summary>
    public enum PPSGActionType
    {
        /// <summary>
        /// Values follow declaration order, starting at zero.
        /// </summary>
        ItemCellEdit,
        AddItem,
        RemoveItem,
        ItemOrderChange
    }
}
