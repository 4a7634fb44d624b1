using System.Collections.Generic;
using System.Reflection;

namespace RnD.Common.Interfaces
{
    /// <summary>
    /// An auditable instance that holds a language view. A language view is an auditable entity that has as parent
    /// without parent view (such as IS_DESCRIPTION - IS, ConfigurationalLanguageEntity - ConfigurationalEntities)
    /// </summary>
    public interface IHasParentLanguageEntity : IHasLanguageEntity
    {
        /// <summary>
        /// Returns the parent standard entity for the current instance, Used only if the entity was retreived
        /// via an custom sql query (i.e. within a method), otherwise the properties ([ParentProperty]) are able to resolve the entity
        /// </summary>
        // ReSharper disable once UnusedMemberInSuper.Global
        IHasLanguageEntity ParentView { get; }

        /// <summary>
        /// Contains parent structure properties to localizable properties mapping. The key is the parent (configurational) property
        /// while the map value is the locazable property. Example, ConfigurationalLanguageEntity.TITLE to
        /// ConfigurationalEntities -> DSP_TITLE
        /// </summary>
        Dictionary<PropertyInfo, PropertyInfo> LocalizablePropertyNameMapping { get; }
    }
}
