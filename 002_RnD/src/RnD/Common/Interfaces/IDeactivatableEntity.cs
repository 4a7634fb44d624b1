/*
 * Entity that can be deactivated through an ACTIVE flag of type NullableBool.
 */
using RnD.Common.Enums;

namespace RnD.Common.Interfaces
{
    public interface IDeactivatableEntity : IEntity
    {
        NullableBool ACTIVE { get; set; }
    }
}
