/*
 * Entity whose INHERIT_AU setting is held as a ThreeState value.
 */
using RnD.Common.Enums;
using RnD.Common.History;

namespace RnD.Common.Interfaces
{
    public interface IEntityWithAttributes : IEntity
    {
        ThreeState INHERIT_AU { get; set; }
    }
}
