/*
 * EnumMember gives each member its number as text for data contract serialization.
 */
namespace RnD.Common.Enums
{
    using System.Runtime.Serialization;
    using System;

    [Serializable]
    public enum SpreadSheetComponentType
    {
        [EnumMember(Value = "0")]
        Predefined = 0,
        [EnumMember(Value = "1")]
        Column = 1
    }
}
