/*
 * Entity whose SIGNOFF_REQUIRED flag, a NullableBool, marks whether sign-off is needed.
 */
using RnD.Common.Enums;

namespace RnD.Common.Interfaces
{
    public interface ISignOffTransitionEntity : IEntity
    {
        NullableBool  SIGNOFF_REQUIRED { get; set; }
    }
}
