using System.ComponentModel;

namespace RnD.Common.Enums
{
    /// <summary>
    /// Defines types of messages displayed inside a layout.
    /// </summary>
    public enum MessageType
    {
        /// <summary>
        /// Descriptions equal the member names; Undefined is zero with an empty description.
        /// </summary>
        [Description("")]
        Undefined,
        [Description("Information")]
        Information,
        [Description("Warning")]
        Warning,
        [Description("Error")]
        Error
    }
}
