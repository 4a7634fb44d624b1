namespace RnD.Common.Interfaces
{
    /// <summary>
    /// Not derived from IEntity, so non-entity types can carry WHY too.
    /// </summary>
    public interface IEntityWithComment
    {
        /// <summary>
        /// The property that contains the comment added by the user
        /// </summary>
        string WHY { get; set; }
    }
}
