using YAXLib;

namespace RnD.Common.Enums
{
    /// <summary>
    /// Types of infofield definition
    /// </summary>
    [YAXEnumDefaultValue(0)]
    public enum InfoFieldType
    {
        /// <summary>
        /// Standard is zero and is the YAXLib fallback when the stored text matches no member.
        /// </summary>
        Standard,
        SpecificationInfoField,
        RequestInfoField,
        WorkflowInfoField
    }
}
