/*
 * Chooses whether a solve minimizes or maximizes the objective value.
 */
namespace LorriVio.SolverWrapper.Common.Enums
{
    public enum LorriVioSolverObjective
    {
        Minimize,
        Maximize
    }
}
