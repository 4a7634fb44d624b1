/*
 * Expression visitor that passes every binary node through a list of interceptors before visiting
 * its operands; the internal constructor registers only EnumToStringSubstitution.
 */
using System.Collections.Generic;
using System.Linq.Expressions;
using RnD.Common.Interfaces;

namespace RnD.Common.Enums
{
  public class EnumRewriterNodeVisitor : ExpressionVisitor
  {
    private readonly List<IEnumRewriterInterceptor> mExpressionProcessors = new List<IEnumRewriterInterceptor>();

    internal EnumRewriterNodeVisitor()
    {
      mExpressionProcessors.Add(new EnumToStringSubstitution());
    }

    protected override Expression VisitBinary(BinaryExpression node)
    {
      foreach (var processor in mExpressionProcessors)
      {
        // A null result means no change; a non-null result replaces the node and is what the next
        // interceptor receives.
        var newNode = processor.ProcessNode(node);
        if (newNode != null)
        {
          node = newNode;
        }
      }
      // The operands of the final node are visited afterwards, so nested comparisons are rewritten
      // too.
      return base.VisitBinary(node);
    }
  }
}
