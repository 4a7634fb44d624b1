namespace RnD.Common.Interfaces
{
    /// <summary>
    /// Contains the specification to a property holding the last used comment
    /// </summary>
    public interface IEntityWithLastComment : IEntity
    {
        /// <summary>
        /// The property that contains the last comment services by the owner
        /// </summary>
        string LAST_COMMENT { get; set; }
    }
}
