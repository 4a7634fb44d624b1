/*
 * Carries a solve outcome: the result array, a status value, an optimization status string, and an
 * exception.
 */
using LorriVio.SolverWrapper.Common.Enums;
using System;

namespace LorriVio.SolverWrapper.Common.Model
{
    public class LorriVioSolverResult
    {
        public double[] Result { get; set; }
        public LorriVioSolverStatus Status { get; set; }
        public string OptimizationStatus { get; set; }
        public Exception Exception { get; set; }
    }
}
