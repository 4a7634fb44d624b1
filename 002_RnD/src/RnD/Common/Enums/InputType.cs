/*
 * Lists input types, each paired with a two-letter code in its Description; Undefined is 0, has an
 * empty code, and is the YAXLib default.
 */
using System.ComponentModel;
using YAXLib;

namespace RnD.Common.Enums
{
    /// <summary>
    /// Types of input.
    /// </summary>
    [YAXEnumDefaultValue(0)]
    public enum InputType
    {
        [Description("")]
        Undefined,
        [Description("kb")]
        Keyboard,
        [Description("dr")]
        Driver,
        [Description("mt")]
        InputMethodResult,
        [Description("pr")]
        InputParameterResult,
        [Description("eq")]
        Equipment,
        [Description("me")]
        InputMethodProperty
    }
}
