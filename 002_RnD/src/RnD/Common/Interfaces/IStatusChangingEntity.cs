namespace RnD.Common.Interfaces
{
    /// <summary>
    /// Entity whose status (SS) moves along its lifecycle (LC, LC_VERSION) through status
    /// transitions.
    /// </summary>
    public interface IStatusChangingEntity : IEntityWithLifecycle
    {
    }

    /// <summary>
    /// Configuration object whose status changes along its lifecycle.
    /// </summary>
    public interface IStatusChangingConfigurationEntity : IStatusChangingEntity
    {
    }
}
