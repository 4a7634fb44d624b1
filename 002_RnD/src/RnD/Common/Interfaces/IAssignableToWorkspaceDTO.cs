namespace RnD.Common.Interfaces
{
    /// <summary>
    /// DTO counterpart of IEntityWithUniqueId, carrying the same workspace-wide identifier.
    /// </summary>
    public interface IAssignableToWorkspaceDTO : IBaseDTO
    {
        /// <summary>
        /// The identifier valid for the whole workspace for the current instance
        /// </summary>
        decimal UNIQUE_ID
        {
            get; set;
        }
    }
}
