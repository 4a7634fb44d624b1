/*
 * Pairs an access right with the UP and US values it applies to.
 */
using RnD.Common.Enums;

namespace RnD.Common.Interfaces
{
    public interface IAccessRightEntity : IEntity
    {
        AccessRight AccessRight { get; set; }
        decimal UP { get; set; }
        decimal US { get; set; }
    }
}
