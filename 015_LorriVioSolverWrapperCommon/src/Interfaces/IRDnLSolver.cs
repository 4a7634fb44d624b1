/*
 * Defines a solver contract that takes problem data and a callback mapping a variable array to
 * objective and constraint values.
 */
using LorriVio.SolverWrapper.Common.Model;
using System;

namespace LorriVio.SolverWrapper.Common.Interfaces
{
    public interface IRDnLSolver
    {
        LorriVioSolverResult Solve(LorriVioSolverProblemData problemData, Func<double[], LorriVioSolverEvaluatorResult> evaluator);
    }
}
