using RnD.Common.Enums;

namespace RnD.Common.Interfaces
{
    /// <summary>
    /// Contract defining members needed to handle Master Data entities
    /// </summary>
    public interface IParentOfFilterableEntity : IEntity
    {
        /// <summary>
        /// The unique identifier
        /// </summary>
        decimal ID { get; }

        /// <summary>
        /// The active property of the entity
        /// </summary>
        NullableBool ACTIVE { get; }

        /// <summary>
        /// The display title of the entity
        /// </summary>
        string DisplayTitle { get; }
    }
}
