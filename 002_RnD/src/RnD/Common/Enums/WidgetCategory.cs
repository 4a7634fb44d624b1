namespace RnD.Common.Enums
{
    /// <summary>
    /// Represents the purpose of a Dashboard Widget
    /// </summary>
    public enum WidgetCategory
    {
        /// <summary>
        /// This widget is defined by the user and could have any usage what the user wants
        /// </summary>
        UserDefined,

        /// <summary>
        /// The widget is used for reporting
        /// </summary>
        Reporting,

        /// <summary>
        /// The widget is used for configuration
        /// </summary>
        Configuration,

        /// <summary>
        /// The widget is used for management
        /// </summary>
        Management,

        /// <summary>
        /// The widget is used for quality purposes
        /// </summary>
        Quality,

        /// <summary>
        /// The widget is used for specifications
        /// </summary>
        Specification
        ,
        /// <summary>
        /// The widget is used for RnD
        /// </summary>
        RnD
        ,
        /// <summary>
        /// The widget is used for SCC
        /// </summary>
        SCC,

        /// <summary>
        /// Shortcut Widget
        /// </summary>
        ShortcutWidget
    }
}
