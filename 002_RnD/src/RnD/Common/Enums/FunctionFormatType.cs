/*
 * Lists layouts for writing a function name with its items; each Description holds a pattern
 * showing where the name, any brackets or colon, and the comma-separated items go.
 */
using System.ComponentModel;

namespace RnD.Common.Enums
{
    /// <summary>
    /// Defines various formats for functions names.
    /// </summary>
    public enum FunctionFormatType
    {
        [Description("")]
        Undefined = 0,
        [Description("FunctionName (item1, item2, ...)")]
        FunctionContentEnumeratedInPharanteses = 1,
        [Description("FunctionName item1, item2, ...")]
        FunctionContentSimplyEnumerated = 2,
        [Description("FunctionName: item1, item2, ...")]
        FunctionContentEnumeratedAfterAColon = 3,
    }
}
