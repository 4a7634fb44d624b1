namespace RnD.Common.Interfaces
{
    /// <summary>
    /// Not derived from IEntity, so any type may expose UNIQUE_ID.
    /// </summary>
    public interface IEntityWithUniqueId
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
