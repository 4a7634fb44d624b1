namespace RnD.Common.Enums
{
    /// <summary>
    /// Indicates what action should be performed when a widget is clicked in layout mode
    /// </summary>
    public enum WidgetAction
    {
        /// <summary>
        /// No action defined
        /// </summary>
        None,
        /// <summary>
        /// The window for a new entity will be opened
        /// </summary>
        Create,
        /// <summary>
        /// An existing entity window will be opened
        /// </summary>
        Open,
        /// <summary>
        /// The window for approving an entity will be opened
        /// </summary>
        Approve,
        /// <summary>
        /// The window for uploading an entity will be opened
        /// </summary>
        Upload,
        /// <summary>
        /// The configuration window will be opened
        /// </summary>
        Config,
        /// <summary>
        /// Redirect to a page without an existing window. The old page will be closed automatically when redirected client-side
        /// </summary>
        Redirect,
        /// <summary>
        /// Redirect to a page by using an existing window from the same workspace.
        /// </summary>
        RedirectSameWindow
    }
}
