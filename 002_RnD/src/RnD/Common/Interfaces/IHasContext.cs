/*
 * Numeric CONTEXT that may be null; IEntityWithContext requires a value.
 */
namespace RnD.Common.Interfaces
{
    public interface IHasContext
    {
        decimal? CONTEXT { get; set; }
    }
}
