/*
 * Value list entry with a Sequence, a numeric or string value, and localized values keyed by int.
 */
using System.Collections.Generic;
using RnD.Common.Interfaces;
using RnD.Common.Utilities;
using YAXLib;

namespace RnD.Common.Model
{
    public interface IValueListItem: IBaseDTO
    {
        decimal? Sequence { get; set; }
        double? Value_F { get; set; }
        string Value_S { get; set; }
        List<CustomKeyValuePair<int, string>> LocalizedValues { get; set; }
    }
}
