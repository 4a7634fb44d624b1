/*
 * Hook that receives a binary expression node and returns the node to use in its place.
 */
using System.Linq.Expressions;

namespace RnD.Common.Interfaces
{
    public interface IEnumRewriterInterceptor
    {
        BinaryExpression ProcessNode(BinaryExpression node);
    }
}
