/*
 * Entity with a required numeric CONTEXT; IHasContext has the nullable form.
 */
namespace RnD.Common.Interfaces
{
    public interface IEntityWithContext
    {
        decimal CONTEXT { get; set; }
    }
}
