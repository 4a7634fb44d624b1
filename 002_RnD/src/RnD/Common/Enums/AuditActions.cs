namespace RnD.Common.Enums
{
    /// <summary>
    /// Action for which custom function will be executed
    /// </summary>
    public enum AuditActions
    {
        /// <summary>
        /// Add
        /// </summary>
        Add,
        /// <summary>
        /// Update
        /// </summary>
        Update,
        /// <summary>
        /// Remove
        /// </summary>
        Remove
    }
}
