/*
 * Short and long description pair for transfer objects, with PascalCase names.
 */
namespace RnD.Common.Interfaces
{
    public interface IHasDescriptionsDTO
    {
        string ShortDescription { get; set; }
        string Description { get; set; }
    }
}
