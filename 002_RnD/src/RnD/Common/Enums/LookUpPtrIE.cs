/*
 * Three lookup kinds, list, SQL and spin, each described by an RndtIe code; Undefined, 0, has an
 * empty code.
 */
using System.ComponentModel;
using YAXLib;

namespace RnD.Common.Enums
{
    [YAXEnumDefaultValue(0)]
    public enum LookUpPtrIE
    {
        [Description("")]
        Undefined,
        [Description("RndtIeList")]
        List,
        [Description("RndtIeSql")]
        Sql,
        [Description("RndtIeSpin")]
        Spin
    }
}
