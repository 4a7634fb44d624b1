/*
 * Reports how a solve ended: success, failed optimization, or general failure.
 */
namespace LorriVio.SolverWrapper.Common.Enums
{
    public enum LorriVioSolverStatus
    {
        Succeeded,
        OptimizationFailed,
        Failed
    }
}
