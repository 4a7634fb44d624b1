using System.ComponentModel;

namespace RnD.Common.Enums
{
    /// <summary>
    /// Value of the formula argument can be assigned as type, function or property
    /// </summary>
    public enum ArgumentValueType
    {
        /// <summary>
        /// Undefined
        /// </summary>
        [Description("")]
        Undefined = 0,
        /// <summary>
        /// Function based
        /// </summary>
        [Description("F")]
        FunctionBased = 1,
        /// <summary>
        /// Dynamic
        /// </summary>
        [Description("D")]
        Dynamic = 2,
        /// <summary>
        /// Static type
        /// </summary>
        [Description("S")]
        StaticType = 3
    }
}
