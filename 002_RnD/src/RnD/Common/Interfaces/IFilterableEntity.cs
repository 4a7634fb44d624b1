/*
 * Entity that exposes the parent master-data entity it can be filtered by.
 */
namespace RnD.Common.Interfaces
{
    public interface IFilterableEntity: IEntity
    {
        IParentOfFilterableEntity ConfigurationalEntity { get; }
    }
}
