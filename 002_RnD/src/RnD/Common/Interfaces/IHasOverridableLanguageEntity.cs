using RnD.Common.History;

namespace RnD.Common.Interfaces
{
    /// <summary>
    /// Like ParentView, but settable so a parent can be attached to rows loaded by custom SQL.
    /// </summary>
    public interface IHasOverridableLanguageEntity : IHasParentLanguageEntity
    {
        /// <summary>
        /// Returns the parent standard entity for the current instance, Used only if the entity was retreived
        /// via an custom sql query (i.e. within a method), otherwise the properties ([ParentProperty]) are able to resolve the entity
        /// </summary>
        IHasLanguageEntity OverridableParentView { get; set; }
    }
}
