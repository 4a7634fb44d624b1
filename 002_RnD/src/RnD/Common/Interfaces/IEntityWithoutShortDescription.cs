namespace RnD.Common.Interfaces
{
    /// <summary>
    /// Entity keyed by a GUID string instead of a short description.
    /// </summary>
    public interface IEntityWithoutShortDescription : IEntity
    {
        /// <summary>
        /// The unique identifier
        /// </summary>
        string GUID { get; set; }
    }
}
