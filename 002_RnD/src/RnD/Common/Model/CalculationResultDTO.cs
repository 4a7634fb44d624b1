namespace RnD.Common.Model
{
    /// <summary>
    /// This relays information about the custom function call of calculations <see cref="CalculationAgent"/>
    /// </summary>
    public class CalculationResultDTO
    {
        /// <summary>
        /// Were the calculations for this object performed successfully?
        /// </summary>
        public bool Succeeded;

        /// <summary>
        /// Was this calculation called?
        /// </summary>
        public bool WasPerformed;
    }
}
