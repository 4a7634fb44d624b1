/*
 * Three versioned contracts: a localizable, deactivatable entity; the same with a numeric ID; and
 * an association entity that carries only a version.
 */
namespace RnD.Common.Interfaces
{
    public interface IConfigurationalEntityWithVersioning : IHasLanguageEntity, IDeactivatableEntity
    {
        decimal VERSION { get; set; }
    }

    public interface IConfEntityWithNumericId : IConfigurationalEntityWithVersioning
    {
        decimal ID { get; set; }
    }

    public interface IConfigurationalAssociationEntityWithVersioning : IEntity
    {
        decimal VERSION { get; set; }
    }
}
