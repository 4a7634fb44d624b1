/*
 * Data transfer object that carries a readable and writable comment.
 */
namespace RnD.Common.Interfaces
{
    public interface IHasComment : IBaseDTO
    {
        string Comment { get; set; }
    }
}
