namespace RnD.Common.Enums
{
    using System.ComponentModel;
    using YAXLib;

    /// <summary>
    /// Values are implicit from Undefined = 0, so new members belong at the end. YAXLib maps
    /// unreadable input to Undefined.
    /// </summary>
    [YAXEnumDefaultValueAttribute(SaveType.Undefined)]
    public enum SaveType
    {
        [Description("")]
        Undefined = 0,

        [Description("ppau")]
        ParameterProfileAttribute,

        [Description("prau")]
        ParameterDefinitionAttribute,

        [Description("mtau")]
        MethodDefinitionAttribute,

        /// <summary>
        /// The Description codes are the saved type keys, and each must stay unique.
        /// </summary>
        [Description("rd")]
        RawData,

        [Description("mt")]
        SaveMethodResult,

        [Description("pr")]
        SaveParameterResult,

        [Description("eq")]
        Equipment,

        [Description("me")]
        SaveMethodProperty
    }
}
