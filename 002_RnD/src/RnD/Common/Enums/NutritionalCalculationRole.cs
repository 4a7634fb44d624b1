/*
 * Three nutritional calculation roles numbered 0 to 2 in declaration order; each Description
 * spells the role as spaced words, so NutritionalData reads Nutritional Data.
 */
using System.ComponentModel;

namespace RnD.Common.Enums
{
    /// <summary>
    /// Enumerates nutritional calculation roles.
    /// </summary>
    public enum NutritionalCalculationRole
    {
        [Description("Nutritional Data")]
        NutritionalData,
        [Description("Calculation Date")]
        CalculationDate,
        [Description("Intermediate Nutritional Control")]
        IntermediateNutritionalControl,
    }
}
