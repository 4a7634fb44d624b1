using RnD.Common.History;
using System.Collections.Generic;

namespace RnD.Common.Interfaces
{
    /// <summary>
    /// Entity with per-language views; UpdateLanguageInstanceDelegate is called with the changed
    /// property, new value and root entity.
    /// </summary>
    public interface IHasLanguageEntity : IEntity
    {
        /// <summary>
        /// Returns a collection of language views for the current entity
        /// </summary>
        ICollection<ILanguageEntity> LanguageView { get; }

        /// <summary>
        /// Attaches a language view to the current entity
        /// </summary>
        void AttachLanguageEntity(ILanguageEntity aLangEntity);

        /// <summary>
        /// A delegate for updating the localized instance
        /// </summary>
        AddLanguageInstance UpdateLanguageInstanceDelegate { get; set; }
    }
}
