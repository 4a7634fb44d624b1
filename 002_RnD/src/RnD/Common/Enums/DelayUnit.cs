using System.ComponentModel;
using YAXLib;

namespace RnD.Common.Enums
{
    /// <summary>
    /// Frequency interval measuring unit
    /// </summary>
    [YAXEnumDefaultValue(DelayUnit.Undefined)]    
    public enum DelayUnit
    {
        /// <summary>
        /// Undefined unit
        /// </summary>
        [Description("")]
        Undefined = 0,
        /// <summary>
        /// Time interval in minutes
        /// </summary>
        [Description("MI")]
        Minute = 1,
        /// <summary>
        /// Time interval in hours
        /// </summary>
        [Description("HH")]
        Hour = 2,
        /// <summary>
        /// Time interval in days
        /// </summary>
        [Description("DD")]
        Day = 3,
        /// <summary>
        /// Time interval in months
        /// </summary>
        [Description("MM")]
        Month = 4,
        /// <summary>
        /// Time interval in months of fixed length
        /// </summary>
        [Description("MF")]
        MonthFixed = 5,
        /// <summary>
        /// Time interval in years
        /// </summary>
        [Description("YY")]
        Year = 6,
        /// <summary>
        /// Time interval in years of fixed length
        /// </summary>
        [Description("YF")]
        YearFixed = 7,
        /// <summary>
        /// Time interval in weeks
        /// </summary>
        [Description("WW")]
        Week = 8
    }
}
