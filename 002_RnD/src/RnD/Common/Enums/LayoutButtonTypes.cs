using System.ComponentModel;

namespace RnD.Common.Enums
{
    /// <summary>
    /// Defines types of buttons inside a layout.
    /// </summary>
    public enum LayoutButtonTypes
    {
        /// <summary>
        /// The description names the property that decides whether this button is shown.
        /// </summary>
        [Description("HasDocumentsInInfofield")]
        DocumentsButton
    }
}
