/*
 * Two nutritional calculation attributes, Configuration at 0 and NutritionalValue at 1, whose
 * Descriptions give the spaced display text.
 */
using System.ComponentModel;

namespace RnD.Common.Enums
{
    /// <summary>
    /// Enumerates nutritional calculation attributes.
    /// </summary>
    public enum NutritionalCalculationAttribute
    {
        [Description("Configuration")]
        Configuration,
        [Description("Nutritional Value")]
        NutritionalValue,
    }
}
