using System.ComponentModel;
using YAXLib;

namespace RnD.Common.Enums
{
    /// <summary>
    /// Cell Type of the info field
    /// </summary>
    [YAXEnumDefaultValue(CellType.Undefined)]    
    public enum CellType
    {
        /// <summary>
        /// Undefined
        /// </summary>
        [Description("")]
        Undefined = 0,

        /// <summary>
        /// Read only / Fixed Value
        /// </summary>
        [Description("F")]
        FixedTextBox = 1,

        /// <summary>
        /// Spin box
        /// </summary>
        [Description("S")]
        SpinBox = 2,

        /// <summary>
        /// Single Line Edit Box
        /// </summary>
        [Description("I")]
        SingleLineEditBox = 3,

        /// <summary>
        /// List Box
        /// </summary>
        [Description("L")]
        ListBox = 4,

        /// <summary>
        /// Drop Down List
        /// </summary>
        [Description("D")]
        DropDownList = 5,

        /// <summary>
        /// Comboco Box
        /// </summary>
        [Description("C")]
        ComboBox = 6,

        /// <summary>
        /// Table input
        /// </summary>
        [Description("T")]
        TableInput = 7,

        /// <summary>
        /// Check Box
        /// </summary>
        [Description("B")]
        CheckBox = 8,

        /// <summary>
        /// Linked Document
        /// </summary>
        [Description("A")]
        LinkedDoc = 9,

        /// <summary>
        /// Derived from another field
        /// </summary>
        [Description("K")]
        CalculatedField = 10,

        /// <summary>
        /// Clickable button
        /// </summary>
        [Description("P")]
        Button = 11,

        /// <summary>
        /// Radio selection button
        /// </summary>
        [Description("R")]
        RadioButton = 12,

        /// <summary>
        /// A mask for entering / displaying data of certain type, i.e. a date "__/__/____"
        /// </summary>
        [Description("M")]
        EditMask = 13,

        /// <summary>
        /// The date control
        /// </summary>
        [Description("G")]
        DateControl = 14,

        /// <summary>
        /// Date and time control
        /// </summary>
        [Description("Y")]
        DateTimeControl = 15,

        /// <summary>
        /// Rich text box
        /// </summary>
        [Description("Z")]
        RichTextBox = 16,

        /// <summary>
        /// A single input box that muliple lines of text can be entered to
        /// </summary>
        [Description("U")]
        MultiLineEditBox = 17,

        /// <summary>
        /// A spread sheet with full client-server synchronization of cell contents and formatting
        /// </summary>
        [Description("E")]
        SpreadSheet = 18,

        /// <summary>
        /// A document list view
        /// </summary>
        [Description("V")]
        DocumentListView = 19,

        // Cell and well kinds the business layer (016) names that have no stored code here.
        /// <summary>
        /// Analytical Blank
        /// </summary>
        Analytical_Blank,
        /// <summary>
        /// Analytical Defined
        /// </summary>
        Analytical_Defined,
        /// <summary>
        /// Anchor Control
        /// </summary>
        Anchor_Control,
        /// <summary>
        /// Center Blank
        /// </summary>
        Center_Blank,
        /// <summary>
        /// Center Control
        /// </summary>
        Center_Control,
        /// <summary>
        /// Edge Control
        /// </summary>
        Edge_Control,
        /// <summary>
        /// Enzyme Blank
        /// </summary>
        Enzyme_Blank,
        /// <summary>
        /// Equipment
        /// </summary>
        Equipment,
        /// <summary>
        /// Grid cell taking input (018's method cells record their values under their own keys)
        /// </summary>
        GridCellInput,
        /// <summary>
        /// Grid cell showing a value
        /// </summary>
        GridCellView,
        /// <summary>
        /// Group
        /// </summary>
        Group,
        /// <summary>
        /// Image
        /// </summary>
        Image,
        /// <summary>
        /// Info Field
        /// </summary>
        InfoField,
        /// <summary>
        /// List Count
        /// </summary>
        ListCount,
        /// <summary>
        /// Matrix
        /// </summary>
        Matrix,
        /// <summary>
        /// No Well
        /// </summary>
        No_Well,
        /// <summary>
        /// Readonly Filtered Text Box
        /// </summary>
        ReadonlyFilteredTextBox,
        /// <summary>
        /// Report
        /// </summary>
        Report,
        /// <summary>
        /// Single Cell
        /// </summary>
        SingleCell,
        /// <summary>
        /// Web Link
        /// </summary>
        WebLink
    }
}
