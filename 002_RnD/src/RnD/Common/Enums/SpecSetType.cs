/*
 * Numbers three spec sets from 1; no member is 0, so default(SpecSetType) matches none.
 */
namespace RnD.Common.Enums
{
    using System;
    using System.ComponentModel;

    [Serializable]
    public enum SpecSetType
    {
        [Description("specsetA")]
        SpecSetA = 1,
        [Description("specsetB")]
        SpecSetB = 2,
        [Description("specsetC")]
        SpecSetC = 3
    }
}
