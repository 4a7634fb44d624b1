/*
 * Three process-wide caches keyed by string, holding lists of PropertyInfo and a map from one
 * PropertyInfo to another. The outer dictionaries are concurrent, but the List and Dictionary
 * values inside them are not synchronized.
 */
using System.Collections.Concurrent;
using System.Collections.Generic;
using System.Reflection;

namespace RnD.Common.MetaData
{
    public static class LanguageMetadataCache
    {
        public static ConcurrentDictionary<string, List<PropertyInfo>> LocalizableProperties = new ConcurrentDictionary<string, List<PropertyInfo>>();
        public static ConcurrentDictionary<string, List<PropertyInfo>> LocalizableLanguageProperties = new ConcurrentDictionary<string, List<PropertyInfo>>();
        public static ConcurrentDictionary<string, Dictionary<PropertyInfo, PropertyInfo>> LocalizablePropertyMappings = new ConcurrentDictionary<string, Dictionary<PropertyInfo, PropertyInfo>>();
    }
}
