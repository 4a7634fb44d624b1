/*
 * Offers reflection lookups of types and property names, plus guard methods that throw
 * BusinessException and otherwise return true so they can sit inside expressions. Also holds a
 * text search for a TypeName value in raw JSON.
 */
namespace RnD.Common
{
    using System;
    using System.Linq;
    using System.Linq.Expressions;
    using System.Reflection;
    using System.Text;

    using Newtonsoft.Json;

    using RnD.Common.Exceptions;

    public static class TypeHelpers
    {
        public static Type GetTypeByName<TAssemblySpecifierType>(string aTypeName)
        {
            var lAssembly = Assembly.GetAssembly(typeof(TAssemblySpecifierType));
            var lTypes = lAssembly.GetTypes();
            // Matches the simple Name without namespace; the first match wins, and null comes back
            // when there is none.
            return lTypes.FirstOrDefault(i => string.Equals(i.Name, aTypeName));
        }

        public static Type GetTypeByName(string aTypeName, Type aReferenceType)
        {
            var lAssembly = Assembly.GetAssembly(aReferenceType);
            var lTypes = lAssembly.GetTypes();
            return lTypes.FirstOrDefault(i => string.Equals(i.Name, aTypeName));
        }

        public static bool ThrowForNothing(object aObject, string aFormatString, params object[] values)
        {
            if (aObject == null)
            {
                throw new BusinessException(string.Format(aFormatString, values));
            }

            return true;
        }

        public static bool ThrowForNothing(object aObjectID, object aObjectVersion, string aDescription)
        {
            if (aObjectID != null && aObjectVersion != null)
            {
                return true;
            }

            var lMessage = new StringBuilder();

            if (aObjectID == null)
            {
                lMessage.Append("Id is null. ");
            }

            if (aObjectVersion == null)
            {
                lMessage.Append("Version is null. ");
            }

            // Both null with "Order" gives "Id is null. Version is null. Order."
            lMessage.Append(aDescription).Append(".");

            throw new BusinessException(lMessage.ToString());
        }

        public static bool IsAllNull(params object[] aItems)
        {
            // An empty argument list returns true.
            return aItems.All(i => i == null);
        }

        public static bool ThrowForFalse(bool aCondition, string aFormatString, params object[] values)
        {
            if (aCondition == false)
            {
                throw new BusinessException(string.Format(aFormatString, values));
            }

            return true;
        }

        public static string GetTypeName(string aBaseDtoJson)
        {
            string lTypeName = "\"TypeName\"";
            // Searches the raw text rather than parsing JSON, so the first "TypeName" anywhere is
            // used, even one inside a nested object or a string value.
            int lIndex = aBaseDtoJson.IndexOf(lTypeName, StringComparison.Ordinal);

            if (lIndex > -1)
            {
                // Remove prefix
                aBaseDtoJson = aBaseDtoJson.Substring(lIndex + lTypeName.Length);

                // Get type name
                return aBaseDtoJson.TextBetween("\"", "\"");
            }

            return string.Empty;
        }

        public static string GetPropertyName<T>(Expression<Func<T>> expression)
        {
            // Only a bare member access works; a body wrapped in a conversion fails the cast.
            return ((MemberExpression)expression.Body).Member.Name;
        }
    }
}
