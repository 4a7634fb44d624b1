namespace RnD.Common.Enums
{
    /// <summary>
    /// Defines the type of the dashboard widget
    /// </summary>
    public enum WidgetType
    {
        /// <summary>
        /// Widget containing a label button. Usually used to create a section in the SCC.
        /// </summary>
        Label,

        /// <summary>
        /// Basic widget with with an icon, name and description. Used for shortcuts to procedures which require some additional action.
        /// </summary>
        Basic,

        /// <summary>
        /// Widget with hardcoded shortcuts
        /// </summary>
        Shortcut,

        /// <summary>
        /// Widget for report viewing. When loaded in runmode a new browser tab will be opened with the report parameter window
        /// </summary>
        ReportViewer,

        /// <summary>
        /// The widget behavior defined by the property LinkTarget of the Widget instance, When loaded in runmode, a new browser tab will be opened with the provided href value for the LinkTarget property
        /// </summary>
        Link
    }
}
