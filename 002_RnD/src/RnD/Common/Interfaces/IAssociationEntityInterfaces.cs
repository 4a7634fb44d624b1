using RnD.Common.Enums;

namespace RnD.Common.Interfaces
{
    /// <summary>
    /// Denotes that the entity has the property APPROVED (which is used in associations - for instance Structures n-n instructions)
    /// </summary>
    public interface IApprovedStateEntity : IEntity
    {
        /// <summary>
        /// The APPROVED property of the entity
        /// </summary>
        NullableBool APPROVED { get; set; }
    }

    /// <summary>
    /// Denotes that the entity has the property PASSED (which is used in associations for plausibility control - PgKeyResults)
    /// </summary>
    public interface IApprovalEntity : IEntity
    {
        /// <summary>
        /// The PASSED property of the entity
        /// </summary>
        NullableBool PASSED { get; set; }
    }
}
