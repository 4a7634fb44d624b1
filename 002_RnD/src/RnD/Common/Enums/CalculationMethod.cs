using System.ComponentModel;
using YAXLib;

namespace RnD.Common.Enums
{
    /// <summary>
    /// Calculation method of the property
    /// </summary>
    [YAXEnumDefaultValue(CalculationMethod.Undefined)]    
    public enum CalculationMethod
    {
        /// <summary>
        /// Undefined
        /// </summary>
        [Description("")]
        Undefined = 0,
        /// <summary>
        /// Function
        /// </summary>
        [Description("F")]
        F = 1,
        /// <summary>
        /// Based on a list of values
        /// </summary>
        [Description("L")]
        L = 2,
        /// <summary>
        /// Hard coded
        /// </summary>
        [Description("H")]
        H = 3,
        /// <summary>
        /// Assignment based
        /// </summary>
        [Description("A")]
        A = 4,
        /// <summary>
        /// Calculation based
        /// </summary>
        [Description("C")]
        C = 5,
        /// <summary>
        /// None
        /// </summary>
        [Description("N")]
        N = 6,

        // Calculation methods the business layer (016) names that have no stored code here.
        /// <summary>
        /// Evaluate
        /// </summary>
        Evaluate,
        /// <summary>
        /// Sum
        /// </summary>
        Sum
    }
}
