/*
 * Language-aware entity with a string VALUE and the Format used to display it.
 */
namespace RnD.Common.Interfaces
{
    public interface IHasLocalizableValue : IHasLanguageEntity, IEntityWithFormat
    {
        string VALUE { get; set; }
    }
}
