using RnD.Common.History;

namespace RnD.Common.Interfaces
{
    /// <summary>
    /// Contains the definition for entities containing a navigation property to an auditable base entity (Structure for instance)
    /// </summary>
    public interface IHasAuditableEntity : IEntity
    {
        /// <summary>
        /// The navigation property
        /// </summary>
        IAuditable AuditableEntity { get; }
    }
}
