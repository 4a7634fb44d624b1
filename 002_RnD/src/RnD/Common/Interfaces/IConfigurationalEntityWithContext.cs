namespace RnD.Common.Interfaces
{
    /// <summary>
    /// Configuration row that holds a context id and its five context keys.
    /// </summary>
    public interface IConfigurationalEntityWithContext : IHasContextKeys
    {
        decimal CONTEXT { get; set; }
    }
}
