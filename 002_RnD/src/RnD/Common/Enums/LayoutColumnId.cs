using System.ComponentModel;

namespace RnD.Common.Enums
{
    /// <summary>
    /// Defines types of layout columns.
    /// </summary>
    public enum LayoutColumnId
    {
        /// <summary>
        /// Descriptions are column template codes; Undefined maps to an empty code and is value
        /// zero.
        /// </summary>
        [Description("")]
        Undefined,
        [Description("ANY_TP")]
        AnyTp,
        [Description("ME_TP")]
        MeTp,
        [Description("SP_TP")]
        SpTp,
        [Description("SC_TP")]
        ScTp,
        [Description("CELL_TP")]
        CellTp,
        [Description("BUTTON_TP")]
        ButtonTp,
        /// <summary>
        /// A column showing an object property: the same value as AnyTp.
        /// </summary>
        [Description("ANY_TP")]
        ObjectProperty = AnyTp,
        /// <summary>
        /// A column of the parameter (a parameter group layout's parameter value).
        /// </summary>
        [Description("PA_TP")]
        Parameter = ButtonTp + 1,
        /// <summary>
        /// Column ids the layout details and the layout helper name that no code above stands
        /// for; each one's code is its name.
        /// </summary>
        IESelector = ButtonTp + 2,
        SubmittedMethod = ButtonTp + 3
    }
}
