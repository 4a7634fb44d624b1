/*
 * Describes a problem to solve: variable and constraint counts, their lower and upper bound
 * arrays, the objective direction, and named solver parameters.
 */
using LorriVio.SolverWrapper.Common.Enums;
using System.Collections.Generic;

namespace LorriVio.SolverWrapper.Common.Model
{
    public class LorriVioSolverProblemData
    {
        public int VariableCount { get; set; }

        public double[] VariableLowerBounds { get; set; }

        public double[] VariableUpperBounds { get; set; }

        public int ConstraintCount { get; set; }

        public double[] ConstraintLowerBounds { get; set; }

        public double[] ConstraintUpperBounds { get; set; }

        public LorriVioSolverObjective Objective { get; set; }

        /// <summary>
        /// Nothing here initializes this list, so it stays null unless a caller assigns it.
        /// </summary>
        public List<LorriVioSolverParameter> SolverParameters { get; set; }
    }
}
