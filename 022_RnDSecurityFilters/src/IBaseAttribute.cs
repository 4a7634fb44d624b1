namespace RnD.Security.Filters
{
    /// <summary>A filter that CustomFilterProvider orders by its position.</summary>
    public interface IBaseAttribute
    {
        int Position { get; set; }
    }
}
