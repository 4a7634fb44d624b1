using System.ComponentModel;

namespace RnD.Common.Enums
{
    /// <summary>
    /// Defines where document is stored 
    /// </summary>
    public enum DocumentAssignType
    {
        /// <summary>
        /// Document is a link
        /// </summary>
        [Description("Link")]
        Link,
        /// <summary>
        /// Document is on external URL
        /// </summary>
        [Description("URL")]
        URL,
        /// <summary>
        /// Document is in Database File Repository
        /// </summary>
        [Description("File")]
        File
    }
}
