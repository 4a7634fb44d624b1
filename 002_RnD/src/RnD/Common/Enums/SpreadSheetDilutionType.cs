/*
 * Column or Cell dilution; EnumMember makes data contracts write them as "0" and "1".
 */
namespace RnD.Common.Enums
{
    using System.Runtime.Serialization;
    using System;

    [Serializable]
    public enum SpreadSheetDilutionType
    {
        [EnumMember(Value = "0")]
        Column = 0,
        [EnumMember(Value = "1")]
        Cell = 1
    }
}
