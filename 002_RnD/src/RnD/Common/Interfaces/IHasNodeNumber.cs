/*
 * Entity with a settable decimal NodeNumber.
 */
namespace RnD.Common.Interfaces
{
    public interface IHasNodeNumber : IEntity
    {
        decimal NodeNumber { get; set; }
    }
}
