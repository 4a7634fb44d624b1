using System;
using System.Linq;
using System.Linq.Expressions;
using System.Reflection;
using Microsoft.VisualBasic.CompilerServices;
using RnD.Common.Interfaces;

namespace RnD.Common.Enums
{
  /// <summary>
  /// Replaces a GetDescription call inside a CompareString call with a constant holding that
  /// description.
  /// </summary>
  internal class EnumEvaluator : IEnumRewriterInterceptor
  {
    private static readonly MethodInfo mCompareStringMethodInfo = typeof(Operators).GetMethod(@"CompareString");
    private static readonly MethodInfo mEnumGetDescriptionMethodInfo = typeof(Common.Enums.EnumExtensions).GetMethod(@"GetDescription");

    public BinaryExpression ProcessNode(BinaryExpression node)
    {
      BinaryExpression retVal = null;
      // True when the CompareString call is the left operand; the other operand is kept as is.
      bool isCompareLeft = true;
      var methodCall = node.Left as MethodCallExpression;

      // go on by checking the right part of the compare
      if (methodCall == null)
      {
        methodCall = node.Right as MethodCallExpression;
        isCompareLeft = false;
      }

      // check if the right part is the method expression using method Microsoft.VisualBasic.CompilerServices.Operators.CompareString
      if (methodCall != null && methodCall.NodeType == ExpressionType.Call && methodCall.Arguments != null)
      {
        var arguments = methodCall.Arguments.ToArray();
        // CompareString takes the two strings and a text-compare flag, hence exactly three
        // arguments.
        if (arguments.Length == 3 && methodCall.Method.Equals(mCompareStringMethodInfo))
        {
          var idx = GetArgumentIndex(arguments);
          if (idx > -1)
          {
            // The original arguments array is modified in place by ReplaceArguments before being
            // passed here.
            var evalMethod = Expression.Call(null, methodCall.Method, ReplaceArguments(arguments, idx));
            retVal = isCompareLeft ? Expression.MakeBinary(node.NodeType, evalMethod, node.Right) : Expression.MakeBinary(node.NodeType, node.Left, evalMethod);
          }
        }
      }
      return retVal;
    }
    /// <summary>
    /// Find the argument adressing the method Common.Enums.EnumExtensions.GetDescription(x), where x is the enum value
    /// Not a found results idx = -1, otherwise idx the adresses position in aarguments.
    /// </summary>
    /// <param name="arguments"></param>
    /// <returns></returns>
    private int GetArgumentIndex(Expression[] arguments)
    {
      var retVal = -1;

      //search the method in the first three arguments, not the fourth!
      for (var i = 0; i < 3; i++)
      {
        var callExp = arguments[i] as MethodCallExpression;
        if (callExp != null && callExp.Method.Equals(mEnumGetDescriptionMethodInfo))
        {
          retVal = i;
          break;
        }
      }

      return retVal;
    }
    /// <summary>
    /// Replace the argument referring to a method descriptor with a compile time constant having the descriptor value
    /// </summary>
    /// <param name="arguments"></param>
    /// <param name="argIndex"></param>
    /// <returns></returns>
    private Expression[] ReplaceArguments(Expression[] arguments, int argIndex)
    {
      //find the enum value inside the arguments array by index argIndex
      var enumValue = (Enum) (((ConstantExpression) ((UnaryExpression) ((MethodCallExpression) arguments[argIndex]).Arguments[0]).Operand).Value);

      //replace method to get the description by a compile time constant which has the descriptor as a value
      arguments[argIndex] = Expression.Constant(enumValue.GetDescription());
      return arguments;
    }
  }
}
