namespace RnD.Common.Interfaces
{
    /// <summary>
    /// Operational row that holds the context id (Nothing when none is set) and the five
    /// context keys copied from its configuration (ContextKeyHelpers.MapTypes).
    /// </summary>
    public interface IOperationalEntityWithContext : IHasContextKeys
    {
        decimal? CONTEXT { get; set; }
    }
}
