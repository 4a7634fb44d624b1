namespace RnD.Common.Interfaces
{
    /// <summary>
    /// Entity whose status (SS) moves along its lifecycle (LC, LC_VERSION) through status
    /// transitions. Each change is audited (WHAT).
    /// </summary>
    public interface IStatusChangingEntity : IEntityWithLifecycle, History.IAuditable
    {
    }

    /// <summary>
    /// Configuration object whose status changes along its lifecycle.
    /// </summary>
    public interface IStatusChangingConfigurationEntity : IStatusChangingEntity
    {
    }
}
