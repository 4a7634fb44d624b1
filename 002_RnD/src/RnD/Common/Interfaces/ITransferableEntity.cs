/*
 * Marks entities with a three-valued TRANSFERRED flag. Two variants add a nullable LAST_MODIFIED
 * timestamp, and only the first of them also requires deactivation.
 */
namespace RnD.Common.Interfaces
{
    using System;
    using RnD.Common.Enums;

    public interface ITransferableEntity : IHasDescriptions, IEntity
    {
        NullableBool TRANSFERRED { get; set; }
    }

    public interface ITransferableEntityWithoutVersioning : ITransferableEntity, IHasDescriptions, IEntity, IDeactivatableEntity
    {
        DateTimeOffset? LAST_MODIFIED { get; set; }
    }

    public interface ITransferableEntityWithoutLifeCycle : ITransferableEntity, IHasDescriptions, IEntity
    {
        DateTimeOffset? LAST_MODIFIED { get; set; }
    }
}
