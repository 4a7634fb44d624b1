using RnD.Common.History;

namespace RnD.Common.Interfaces
{
    /// <summary>
    /// Language view row; LanguageId selects the language and ParentEntity is the auditable owner.
    /// </summary>
    public interface ILanguageEntity : IEntity
    {
        /// <summary>
        /// The LANGUAGE_ID of the language entity (LANG_ID)
        /// </summary>
        decimal LanguageId { get; set; }

        IAuditable ParentEntity { get; }
    }

    /// <summary>
    /// Represents the contract type for entities which
    /// language views has the TITLE/VALUE and SHORT_DESC/VALUE_COMMENT combination
    /// (such as - PpSegmentLanguage, PaLanguage)
    /// </summary>
    public interface ILanguageEntityHasValue : ILanguageEntity
    {
        /// <summary>
        /// Value stored alongside the title or short-description combination.
        /// </summary>
        string Value { get; set; }
    }

    /// <summary>
    /// Invoked when a localizable property changes, so the matching language instance can be
    /// updated.
    /// </summary>
    public delegate void AddLanguageInstance(System.Reflection.PropertyInfo aChangedProperty, string aValue, IHasLanguageEntity aRootEntity);
}
