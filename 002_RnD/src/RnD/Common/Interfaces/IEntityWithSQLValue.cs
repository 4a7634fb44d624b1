/*
 * Entities that hold SQL text, and entities that reach such an entity through a typed navigation
 * property.
 */
namespace RnD.Common.Interfaces
{
    public interface IHasSqlEntity<T> : IEntity where T : IEntityWithSQLValue
    {
        T SqlNavigationProperty { get; set; }
    }

    public interface IEntityWithSQLValue : IEntity
    {
        string SQLTEXT { get; set; }
    }
}
