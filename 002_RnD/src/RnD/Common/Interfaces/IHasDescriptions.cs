namespace RnD.Common.Interfaces
{
    /// <summary>
    /// Entity-side descriptions in column naming.
    /// </summary>
    public interface IHasDescriptions : IEntity
    {
        /// <summary>
        /// The description of the entity
        /// </summary>
        string DESCRIPTION { get; set; }
        /// <summary>
        /// The short description of the entity
        /// </summary>
        string SHORT_DESC { get; set; }
    }
}
