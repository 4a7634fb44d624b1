/*
 * Mirrors LookUpPtrIE with the same three lookup kinds, here described by RndvMtcell codes;
 * Undefined stays 0 with an empty code.
 */
using System.ComponentModel;
using YAXLib;

namespace RnD.Common.Enums
{
    [YAXEnumDefaultValue(0)]
    public enum LookUpPtrMTCELL
    {
        [Description("")]
        Undefined,
        [Description("RndvMtcelllist")]
        List,
        [Description("RndvMtcellsql")]
        Sql,
        [Description("RndvMtcellspin")]
        Spin
    }
}
