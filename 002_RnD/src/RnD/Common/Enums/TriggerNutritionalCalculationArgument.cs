using System;

namespace RnD.Common.Enums
{
    /// <summary>
    /// Trigger argument types
    /// </summary>
    [Serializable]
    public enum TriggerNutritionalCalculationArgument
    {
        /// <summary>
        /// Values are implicit, so new arguments should be added at the end.
        /// </summary>
        CalculationDate,
        PPSGLevel
    }
}
