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
        SaveMethodProperty,

        // Save kinds the business layer (016) names that have no stored code here.
        /// <summary>
        /// Attribute
        /// </summary>
        Attribute,
        /// <summary>
        /// Delete
        /// </summary>
        Delete,
        /// <summary>
        /// Delete All
        /// </summary>
        DeleteAll,
        /// <summary>
        /// Improved
        /// </summary>
        Improved,
        /// <summary>
        /// Restore Cell Dependency
        /// </summary>
        RestoreCellDependency,
        /// <summary>
        /// Restore Cell Dependency Within Multi Parameter
        /// </summary>
        RestoreCellDependencyWithinMultiParameter,
        /// <summary>
        /// Restore Cell Dependency Within Parameter Group
        /// </summary>
        RestoreCellDependencyWithinParameterGroup,
        /// <summary>
        /// Restore Cell Sample Multiparameter
        /// </summary>
        RestoreCellSampleMultiparameter,
        /// <summary>
        /// Restore Cell Type
        /// </summary>
        RestoreCellType,
        /// <summary>
        /// Restore Cell Type Within Param Group
        /// </summary>
        RestoreCellTypeWithinParamGroup,
        /// <summary>
        /// Restore Multiparameter Sample Cell
        /// </summary>
        RestoreMultiparameterSampleCell,
        /// <summary>
        /// Wysiwyg
        /// </summary>
        WYSIWYG
    }
}
