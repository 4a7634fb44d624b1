using System.ComponentModel;

namespace RnD.Common.Enums
{
    /// <summary>
    /// Enum for specific car declaration gui attributes.
    /// </summary>
    public enum ComponentDeclarationAttribute
    {
        /// <summary>
        /// Describes which control role the attribute has
        /// </summary>
        [Description("Component Declaration Role")]
        ComponentDeclarationRole,

        /// <summary>
        /// Contains the name of the infofield(s) within which the may contain rule will be rendered.
        /// </summary>
        [Description("May Contain Column")]
        MayContainColumn
    }
}
