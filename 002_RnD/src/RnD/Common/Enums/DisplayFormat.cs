using System.ComponentModel;

namespace RnD.Common.Enums
{
    /// <summary>
    /// Enum representing formats in which the column cell can be displayed
    /// </summary>
    public enum DisplayFormat
    {
        /// <summary>
        /// Undefined
        /// </summary>
        [Description("")]
        Undefined = 0,
        /// <summary>
        /// Date as date format
        /// </summary>
        [Description("D")]
        DateAsDateFormat = 1,
        /// <summary>
        /// Date as time format
        /// </summary>
        [Description("T")]
        DateAsTimeFormat = 2,
        /// <summary>
        /// Date and time format
        /// </summary>
        [Description("G")]
        DateTimeFormat = 3,
        /// <summary>
        /// Default text format with the alignment from right to left
        /// </summary>
        [Description("@")]
        DefaultTextFormat = 4,
        /// <summary>
        /// Float format
        /// </summary>
        [Description("F")]
        FloatFormat = 5,
        /// <summary>
        /// Integer format
        /// </summary>
        [Description("I")]
        IntegerFormat = 6,
        /// <summary>
        /// The separator of a layout column's type and the id it names ("AU_VTP@12"), as 017's
        /// PPSGLayoutColumnDTO reads it; declared after DefaultTextFormat so that code reads back
        /// as DefaultTextFormat.
        /// </summary>
        [Description("@")]
        StringifiedEnum = 7
    }
}
