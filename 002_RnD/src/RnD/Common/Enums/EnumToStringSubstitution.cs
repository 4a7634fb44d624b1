/*
 * Interceptor that rewrites == and != tests between a converted enum property and an int constant,
 * the shape C# gives such comparisons in expression trees. The rewrite compares the property's
 * _STR sibling with the enum value's description instead. ProcessNode accepts the operands in
 * either order. GetLeftMember maps the enum property to its _STR property, and GetRightMember
 * turns the int into a description. Any step that cannot apply yields null, and the visitor then
 * keeps the original node.
 */
using System;
using System.Linq.Expressions;
using System.Reflection;
using RnD.Common.Interfaces;

namespace RnD.Common.Enums
{
  internal class EnumToStringSubstitution : IEnumRewriterInterceptor
  {
    private static readonly Type IntegerType = typeof(int);
    private const String StrConst = "_STR";

    public BinaryExpression ProcessNode(BinaryExpression node)
    {
      ConstantExpression rightMemberExpression = null;
      UnaryExpression leftMemberExpression;
      BinaryExpression retVal = null;
      // The converted enum member may sit on either side; the constant is taken from the opposite
      // side.
      leftMemberExpression = node.Left as UnaryExpression;
      if (leftMemberExpression == null)
      {
        leftMemberExpression = node.Right as UnaryExpression;
        if (leftMemberExpression != null)
        {
          rightMemberExpression = node.Left as ConstantExpression;
        }
      }
      else
      {
        rightMemberExpression = node.Right as ConstantExpression;
      }

      // The constant must be typed int, so enums whose comparisons use another underlying type are
      // never rewritten.
      if ((node.NodeType == ExpressionType.Equal || node.NodeType == ExpressionType.NotEqual) && leftMemberExpression != null && rightMemberExpression != null && leftMemberExpression.Operand.Type.IsEnum && IntegerType == rightMemberExpression.Type)
      {
        retVal = GetNewExpression(leftMemberExpression, rightMemberExpression, node.NodeType);
      }
      return retVal;
    }

    private BinaryExpression GetNewExpression(UnaryExpression unaryNode, ConstantExpression constantNode, ExpressionType nodeType)
    {
      Type enumType = null;

      //get the node which refers to the enums value
      MemberExpression leftMemberExpression = GetLeftMember(unaryNode, ref enumType);
      if (leftMemberExpression == null)
      {
        return null;
      }

      //get the node which refers to the enums descr. by the value
      ConstantExpression rightMemberExpression = GetRightMember(constantNode, enumType);
      // Example: Convert(e.Status) == 2 becomes e.Status_STR == D, where D is the description of
      // enum value 2. The operator is kept, and the member is always placed on the left.
      return rightMemberExpression != null ? Expression.MakeBinary(nodeType, leftMemberExpression, rightMemberExpression) : null;
    }

    /// <summary>
    /// The enum type is taken from the property type and handed back through aEnumType. The member
    /// must be a property, since it is cast to PropertyInfo. A missing _STR property returns null.
    /// </summary>
    private MemberExpression GetLeftMember(UnaryExpression unaryNode, ref Type aEnumType)
    {
      MemberExpression enumMember = unaryNode.Operand as MemberExpression;
      if (enumMember == null)
      {
        return null;
      }
      //set enum type for further processing
      aEnumType = ((PropertyInfo) enumMember.Member).PropertyType;

      //find source member which could be used instead
      var sourceProperty = enumMember.Expression.Type.GetProperty(enumMember.Member.Name + StrConst, BindingFlags.NonPublic | BindingFlags.Public | BindingFlags.Instance);
      if (sourceProperty != null)
      {
        return Expression.Property(enumMember.Expression, sourceProperty);
      }
      return null;
    }

    private ConstantExpression GetRightMember(ConstantExpression constantNode, Type aEnumType)
    {
      //get enum description
      return Expression.Constant(GetEnumDescriptionFromIndex((int) constantNode.Value, aEnumType));
    }

    /// <summary>
    /// Enum.ToObject accepts any int, including values that name no enum member.
    /// </summary>
    private string GetEnumDescriptionFromIndex(int index, Type aEnumType)
    {
      return ((Enum) Enum.ToObject(aEnumType, index)).GetDescription();
    }
  }
}
