/*
 * Entity with its own access right plus a read-only sequence of per-UP and per-US rights entries.
 */
using RnD.Common.Enums;
using System.Collections.Generic;

namespace RnD.Common.Interfaces
{
    public interface IEntityWithAccessRights : IEntity
    {
        AccessRight AccessRight { get; set; }
        IEnumerable<IAccessRightEntity> AccessRights { get; }
    }
}
