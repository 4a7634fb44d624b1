/*
 * Expression visitor that rewrites member accesses in LINQ expression trees so they target string
 * or localized properties. An enum property read on an IEntity becomes a call to a static
 * converter, applied to the entity's matching _STR property. The converter lives on a type found
 * at runtime among the loaded assemblies. A property listed as localizable for its owner type is
 * swapped for its _MAIN or _COMPUTED variant, chosen from the language id in the thread execution
 * context.
 */
using System;
using System.Linq;
using System.Linq.Expressions;
using System.Reflection;
using RnD.Common.Interfaces;
using RnD.Common.MetaData;
using RnD.Common.Utilities;

namespace RnD.Common.Enums
{
  public class EnumRewriterMemberVisitor : ExpressionVisitor
  {
    private const String mDataLangKey = @"User.LngId";

    private Type mEdmFunctionContainer;
    /// <summary>
    /// Resolved by scanning all loaded assemblies for the type named below. A found type is cached,
    /// but while none is found the scan repeats on every access and null is returned.
    /// </summary>
    public Type EdmFunctionContainer
    {
      get
      {
        if (mEdmFunctionContainer == null)
        {
          var edmFunctionContainerAssembly = AppDomain.CurrentDomain.GetAssemblies().FirstOrDefault(a => a.GetType(mTypeName) != null);
          if (edmFunctionContainerAssembly != null)
          {
            mEdmFunctionContainer = edmFunctionContainerAssembly.GetType(mTypeName);
          }
        }
        return mEdmFunctionContainer;
      }
    }

    private const String mTypeName = @"RnD.Model.EF.Enums.EdmFunctions";
    protected override Expression VisitMember(MemberExpression aNode)
    {
      // Only enum properties on IEntity types are rewritten; aNode.Expression is null for static
      // members, which are skipped here.
      if (aNode.Type.IsEnum && aNode.Expression != null && typeof(IEntity).IsAssignableFrom(aNode.Expression.Type))
      {
        // Example: an enum property Status of enum type OrderState needs a Status_STR property on
        // the same entity and a static ConvertOrderState method on the container type.
        var enumStringPropertyName = aNode.Member.Name + @"_STR";
        var converterMethodName = @"Convert" + aNode.Type.Name;
        var enumStringProperty = aNode.Expression.Type.GetProperty(enumStringPropertyName, BindingFlags.NonPublic | BindingFlags.Public | BindingFlags.Instance);
        // Enum properties without a _STR sibling are left unchanged.
        if (enumStringProperty == null)
        {
          return base.VisitMember(aNode);
        }

        var enumStringPropertyMember = Expression.MakeMemberAccess(aNode.Expression, enumStringProperty);
        // When the container type is absent, the enum node falls through to the localization check
        // below.
        if (EdmFunctionContainer != null)
        {
          var convertMethod = EdmFunctionContainer.GetMethod(converterMethodName, BindingFlags.NonPublic | BindingFlags.Public | BindingFlags.Static);
          if (convertMethod == null)
          {
            // A _STR property without its converter throws, which stops the rewrite of the whole
            // expression.
            throw new ArgumentException(@"No converter found for enum property " + aNode.Member.Name);
          }
          return Expression.Call(convertMethod, enumStringPropertyMember);
        }
      }
      // Localizable properties are keyed by the owner's simple type name, so types sharing a name
      // in different namespaces share entries.
      if (aNode.Expression != null && LanguageMetadataCache.LocalizableProperties.ContainsKey(aNode.Expression.Type.Name) && LanguageMetadataCache.LocalizableProperties[aNode.Expression.Type.Name].Any(x => String.Equals(x.Name, aNode.Member.Name)))
      {
        var langId = ThreadExecutionContextHelper.TryGetContextValue(mDataLangKey);
        // When present, the context value must be a boxed decimal. Language id 1 selects _MAIN,
        // and any other id or no id selects _COMPUTED. Example: Name becomes Name_MAIN for id 1
        // and Name_COMPUTED for id 2. Both variants must exist on the owner type.
        var localizedPropertyInfo = aNode.Expression.Type.GetProperty(aNode.Member.Name + ((langId != null && (Decimal) langId == 1) ? "_MAIN" : "_COMPUTED"), BindingFlags.NonPublic | BindingFlags.Public | BindingFlags.Instance);
        var localMemberAccess = Expression.MakeMemberAccess(aNode.Expression, localizedPropertyInfo);
        // The replacement is passed to the base visitor so its own sub-expression is visited as
        // well.
        return base.VisitMember(localMemberAccess);
      }
      return base.VisitMember(aNode);
    }
  }
}
