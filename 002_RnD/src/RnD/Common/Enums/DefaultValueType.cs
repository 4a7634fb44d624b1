using System.ComponentModel;
using YAXLib;

namespace RnD.Common.Enums
{
    /// <summary>
    /// The default value type.
    /// </summary>
    [YAXEnumDefaultValue(DefaultValueType.Undefined)]    
    public enum DefaultValueType
    {
        /// <summary>
        /// Undefined default value
        /// </summary>
        [Description("")]
        Undefined = 0,
        /// <summary>
        /// Fixed value
        /// </summary>
        [Description("F")]
        Fixed = 1,
        /// <summary>
        /// Attribute based value
        /// </summary>
        [Description("A")]
        Attribute = 2,
        /// <summary>
        /// Standard property based value
        /// </summary>
        [Description("S")]
        Standard = 3
    }
}
