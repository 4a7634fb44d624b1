using System.ComponentModel;
using YAXLib;

namespace RnD.Common.Enums
{
    /// <summary>
    /// Specifies how an info field is displayed in the client
    /// Relates to the CELL_TYPE table
    /// </summary>
    [YAXEnumDefaultValue(DisplayType.Undefined)]    
    public enum DisplayType
    {
        /// <summary>
        /// Undefined
        /// </summary>
        [Description("")]
        Undefined = 0,
        /// <summary>
        /// Linked Document
        /// </summary>
        [Description("A")]
        LinkedDocument = 1,
        /// <summary>
        /// Check Box
        /// </summary>
        [Description("B")]
        CheckBox = 2,
        /// <summary>
        /// Combo Box
        /// </summary>
        [Description("C")]
        ComboBox = 3,
        /// <summary>
        /// "Drop Dowm Box
        /// </summary>
        [Description("D")]
        DropDownListBox = 4,
        /// <summary>
        /// Embedded Object
        /// </summary>
        [Description("E")]
        EmbeddedObject = 5,
        /// <summary>
        /// Fixed Text
        /// </summary>
        [Description("F")]
        FixedText = 6,
        /// <summary>
        /// Date Control
        /// </summary>
        [Description("G")]
        DateControl = 7,
        /// <summary>
        /// Hyper Link
        /// </summary>
        [Description("H")]
        HyperLink = 8,
        /// <summary>
        /// Edit Field
        /// </summary>
        [Description("I")]
        EditField = 9,
        /// <summary>
        /// Multiple Combo Box
        /// </summary>
        [Description("J")]
        MultiComboBox = 10,
        /// <summary>
        /// Calulated Field
        /// </summary>
        [Description("K")]
        CalculatedField = 11,
        /// <summary>
        /// List Box
        /// </summary>
        [Description("L")]
        ListBox = 12,
        /// <summary>
        /// Edit Mask 0 Parameter
        /// </summary>
        [Description("M")]
        EditMask0Parameter = 13,
        /// <summary>
        /// Document Icon
        /// </summary>
        [Description("N")]
        DocumentIcon = 14,
        /// <summary>
        /// On Demand
        /// </summary>
        [Description("O")]
        OnDemand = 15,
        /// <summary>
        /// Pre Loaded
        /// </summary>
        [Description("P")]
        PreLoaded = 16,
        /// <summary>
        /// Table
        /// </summary>
        [Description("Q")]
        Table = 17,
        /// <summary>
        /// Radio Button
        /// </summary>
        [Description("R")]
        RadioButton = 18,
        /// <summary>
        /// Spin Box
        /// </summary>
        [Description("S")]
        SpinBox = 19,
        /// <summary>
        /// Table Input Cell Result Control
        /// </summary>
        [Description("T")]
        TableInputCell0ResultControl = 20,
        /// <summary>
        /// Multi Line Edit Field
        /// </summary>
        [Description("U")]
        MultiLineEditField = 21,
        /// <summary>
        /// Document List View
        /// </summary>
        [Description("V")]
        DocumentListView = 22,
        /// <summary>
        /// Document Detailed View
        /// </summary>
        [Description("W")]
        DocumentDetailedView = 23,
        /// <summary>
        /// Formula Workbench Matrix View
        /// </summary>
        [Description("X")]
        FWBMatrixView = 24,
        /// <summary>
        /// Date Time Control
        /// </summary>
        [Description("Y")]
        DateTimeControl = 25,
        /// <summary>
        /// Rich Text Box
        /// </summary>
        [Description("Z")]
        RichTextBox = 26,

        /// <summary>
        /// A hierarchical view which indicates the Parameter profile setup. 
        /// It consists of two columns - Parameter and Key, where the second one is optional. 
        /// It is updated by clicking the refresh icon on the right.
        /// </summary>
        [Description("@")]
        ParameterProfileGrid = 27,

        /// <summary>
        /// A table style view which holds the list of components (with attached meta-data) which
        /// is part of that specific BOM.
        /// </summary>
        [Description("%")]
        BillOfMaterial = 28,

        /// <summary>
        /// An image view
        /// </summary>
        [Description("#")]
        Image = 29,
        /// <summary>
        /// A component list view
        /// </summary>
        [Description("*")]
        ComponentList = 30,

        /// <summary>
        /// A LookUp Values
        /// </summary>
        [Description("+")]
        LookUpValues = 31,
        /// <summary>
        /// A Button
        /// </summary>
        [Description("-")]
        Button = 32,
        /// <summary>
        /// A SpreadSheet
        /// </summary>
        [Description("_")]
        SpreadSheet = 33,
        /// <summary>
        /// Display types the info field, info card, task key and workspace code names that no
        /// CELL_TYPE letter above stands for; each one's code is its name.
        /// </summary>
        Info_Field_From_Parameter_Spec = 34,
        Info_Field_From_BOM = 35,
        SpreadsheetSize = 36,
        Hidden = 37,
        Guid = 38,
        Barcode = 39,
        ThreeDViewer = 40,
        ReferenceOtherObject = 41,
        StatusCodeList = 42,
        QuestionAttributeSet = 43,
        AddPipingComponentType = 44,
        BoolOrCombo = 45,
        PivotParameterGroup = 46,
        Troubleshooting = 47,
        WorkingCalender = 48,
        schedulerEventInfoCardSection = 49,
        SPECIFIC_VALUE_TRANS = 50,
        VersionDateRangeColumn = 51,
        ObjectSelect = 52,
        Fake = 53,
        FakeWithoutHeader = 54,
        Fake_Label = 55,
        InfoField = 56,
        /// <summary>
        /// Single text: the same value as EditField.
        /// </summary>
        [Description("I")]
        SingleText = EditField,
        /// <summary>
        /// String: the same value as EditField.
        /// </summary>
        [Description("I")]
        String_T = EditField
    }
}
