/*
 * Data transfer object that can be asked to evaluate its nested types.
 */
using System.Linq.Expressions;

namespace RnD.Common.Interfaces
{
    public interface IEnumeratorEvaluator : IBaseDTO
    {
        void EvaluateNestedTypes();
    }
}
