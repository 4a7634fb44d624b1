/*
 * Carries one evaluation, an objective value plus an array of constraint values.
 */
namespace LorriVio.SolverWrapper.Common.Model
{
    public class LorriVioSolverEvaluatorResult
    {
        public double[] ConstraintValues { get; set; }

        public double ObjectiveValue { get; set; }
    }
}
