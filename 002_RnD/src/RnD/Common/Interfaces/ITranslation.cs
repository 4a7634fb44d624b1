/*
 * Holds the translated values for one language, as property name and value pairs.
 */
using System.Collections.Generic;

using RnD.Common.Utilities;

namespace RnD.Common.Interfaces
{
    public interface ITranslation
    {
        decimal LanguageId { get; set; }
        List<CustomKeyValuePair<string, string>> LocalizedProperties { get; set; }
    }
}
