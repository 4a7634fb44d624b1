using System;

namespace RnD.Common.Interfaces
{
    /// <summary>
    /// Entity that records when its status last changed; its status changes go through the
    /// entity approver.
    /// </summary>
    public interface IHasLastStatusChange : IEntity
    {
        DateTimeOffset? LAST_STATUS_CHANGE { get; set; }
    }

    /// <summary>
    /// Operational entity that can be deactivated through its effective dates when its status
    /// changes.
    /// </summary>
    public interface ISupportsOperationalDeactivating : IEntity
    {
    }
}
