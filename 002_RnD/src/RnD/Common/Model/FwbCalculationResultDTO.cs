namespace RnD.Common.Model
{
    /// <summary>
    /// Used in IClientContextFacade to return calculation values to fwb sheet
    /// </summary>
    public class FwbCalculationResultDTO
    {
        /// <summary>
        /// One calculated value per material and parameter, as text or as a quantity.
        /// </summary>
        public decimal MaterialUniqueID;
        public decimal ParameterID;
        public string ValueS;
        public double? Quantity;
    }
}
