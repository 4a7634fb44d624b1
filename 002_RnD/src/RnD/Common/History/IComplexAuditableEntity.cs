/*
 * Auditable entity that also points to the auditable entity it belongs to.
 */
namespace RnD.Common.History
{
    public interface IComplexAuditableEntity : IAuditable
    {
        IAuditable ParentEntity { get; set; }
    }
}
