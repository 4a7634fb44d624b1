/*
 * Data object that carries a template's id, version, short description and code mask.
 */
namespace RnD.Common.Interfaces
{
    public interface ISupportsCodeMask : IBaseDTO
    {
        decimal? TemplateId { get; set; }
        decimal? TemplateVersion { get; set; }
        string TemplateShortDescription { get; set; }
        string CodeMask { get; set; }
    }
}
