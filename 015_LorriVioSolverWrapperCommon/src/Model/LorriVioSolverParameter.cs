/*
 * Holds a single named numeric setting passed to the solver.
 */
namespace LorriVio.SolverWrapper.Common.Model
{
    public class LorriVioSolverParameter
    {
        public string Name { get; set; }
        public double Value { get; set; }
    }
}
