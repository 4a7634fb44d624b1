using System.ComponentModel;

namespace RnD.Common.Enums
{
    /// <summary>
    /// Types of attribute inclusion in a layout.
    /// </summary>
    public enum IncludedInLayout
    {
        /// <summary>
        /// Description text equals the member name, so lookups by either one give the same result.
        /// </summary>
        [Description("Mandatory")]
        Mandatory,
        [Description("Optional")]
        Optional
    }
}
