using System.ComponentModel;
using YAXLib;

namespace RnD.Common.Enums
{
    /// <summary>
    /// Boolean value that may be undefined.
    /// </summary>
    [YAXEnumDefaultValue(0)]
    public enum NullableBool
    {
        /// <summary>
        /// Undefined has a null description, so it has no stored code; True stores "1" and False
        /// stores "0".
        /// </summary>
        [Description(null)]
        Undefined,
        /// <summary>
        /// Names of Undefined that callers use as a default ("no value"); same null description.
        /// </summary>
        [Description(null)]
        Nothing = Undefined,
        [Description(null)]
        NULL = Undefined,
        [Description("1")]
        True,
        [Description("0")]
        False,
        /// <summary>
        /// No: the same value as False.
        /// </summary>
        [Description("0")]
        No = False,
        /// <summary>The name the model and the integration layer use for Undefined (same stored code).</summary>
        [Description(null)]
        Null = Undefined,
        /// <summary>The name the event manager (011) and the business layer use for True (same stored code).</summary>
        [Description("1")]
        Yes = True
    }
}
