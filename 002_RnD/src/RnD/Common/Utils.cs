/*
 * Gathers small helpers: a guard against null decimals, and ways to get a property name from an
 * object or a lambda. Lookups add a _COMPUTED or _MAIN suffix to properties listed as localizable
 * in LanguageMetadataCache. Also covers whitespace removal and a check for whether two nullable
 * decimals differ.
 */
namespace RnD.Common
{
    using System;
    using System.Collections.Generic;
    using System.Linq;
    using System.Linq.Expressions;
    using System.Reflection;

    using RnD.Common.Exceptions;
    using RnD.Common.MetaData;

    public static class Utils
    {
        public static void CheckNullable(params decimal?[] aArg)
        {
            // Throws if any argument is null; with no arguments nothing is checked.
            if (aArg.Any(n => !n.HasValue))
            {
                throw new BusinessException("Nullable decimal must have a value!");
            }
        }

        [Obsolete("Use <nameof> instead")]
        public static string GetPropertyNameFast<T>(T aElem) where T : class
        {
            if (aElem != null)
            {
                // The result depends only on the type T, not on the value; the value matters only
                // for the null check.
                return typeof(T).GetProperties()[0].Name;
            }

            return string.Empty;
        }

        [Obsolete("Use <nameof> instead")]
        public static string GetPropertyName<T>(Expression<Func<T>> expression)
        {
            return ((MemberExpression)expression.Body).Member.Name;
        }

        [Obsolete("Use <nameof> instead")]
        public static string GetPropertyName<T1, TResult>(Expression<Func<T1, TResult>> aExpression)
        {
            // Very surprising,I have to do this because CompareBy(i => i.MBCName) and CompareBy(i => i.SomeRecord.MBCName) create different expression bodies!

            MemberExpression lExpression = aExpression.Body as MemberExpression;

            // ReSharper disable once PossibleNullReferenceException
            return lExpression != null ? lExpression.Member.Name : ((MemberExpression)((UnaryExpression)aExpression.Body).Operand).Member.Name;
        }

        public static string GetLocalizedPropertyName<T1, TResult>(Expression<Func<T1, TResult>> aExpression)
        {
            string lTypeName = typeof(T1).Name;
            // Unlike the overload above, a body wrapped in a conversion fails this cast.
            string lMemberName = ((MemberExpression)aExpression.Body).Member.Name;

            List<PropertyInfo> lProperties;
            // The lookup uses the simple type name, so types sharing a name in different
            // namespaces resolve to the same entry.
            if (LanguageMetadataCache.LocalizableProperties.TryGetValue(lTypeName, out lProperties))
            {
                if (lProperties.SingleOrDefault(x => string.Equals(x.Name, lMemberName)) != null)
                {
                    // A localizable property Name on its type maps to Name_COMPUTED; any other
                    // name stays unchanged.
                    return lMemberName + "_COMPUTED";
                }
            }

            return lMemberName;
        }

        private static bool GetPropertyNameForLocalization(string aType, string aProperty)
        {
            List<PropertyInfo> lProperties;
            if (LanguageMetadataCache.LocalizableProperties.TryGetValue(aType, out lProperties))
            {
                if (lProperties.SingleOrDefault(x => string.Equals(x.Name, aProperty)) != null)
                {
                    return true;
                }
            }

            return false;
        }

        public static string GetLocalizedPropertyName(string aType, string aProperty)
        {
            if (!GetPropertyNameForLocalization(aType, aProperty))
            {
                return aProperty;
            }

            return aProperty + "_COMPUTED";
        }

        public static string GetMainPropertyName(string aType, string aProperty)
        {
            if (!GetPropertyNameForLocalization(aType, aProperty))
            {
                return aProperty;
            }

            // For a localizable property the _MAIN suffix is added, so Name becomes Name_MAIN.
            return aProperty + "_MAIN";
        }

        public static string GetStringWitoutEmptySpace(string aInputString)
        {
            // Removes every whitespace character, inner ones included, so " a b\t" becomes "ab".
            return new string(aInputString.Where(x => !char.IsWhiteSpace(x)).ToArray());
        }

        /// <summary>
        /// True when the two values differ: unequal values, or a value against null.
        /// </summary>
        public static bool CompareNullabelDecimals(decimal? aSource, decimal? aDestination)
        {
            if (aSource.HasValue && aDestination.HasValue)
            {
                return aSource.Value != aDestination.Value;
            }

            // Here at most one side has a value: (1, null) gives true and (null, null) gives
            // false.
            return (aSource.HasValue == false && aDestination.HasValue) || (aSource.HasValue && aDestination.HasValue == false);
        }
    }
}
