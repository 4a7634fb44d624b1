/*
 * Entity linked to a DC through its identifier and version.
 */
namespace RnD.Common.Interfaces
{
    public interface IDocumentEntity : IEntity
    {
        decimal DC { get; set; }
        decimal DC_VERSION { get; set; }
    }
}
