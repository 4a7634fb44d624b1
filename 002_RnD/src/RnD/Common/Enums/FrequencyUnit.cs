using System.ComponentModel;

namespace RnD.Common.Enums
{
    /// <summary>
    /// Specifies the type of unit that is used for defining the repeat frequency.
    /// That is: minutes, hours, days, weeks, months and years. FrequencyUnit
    /// is only used for Time Based repeat frequencies.
    /// In case of Minutes, Hours, Days and Weeks, the recurrent pattern is fixed. 
    /// Here, the next event will always exactly take place X units later. 
    /// If the start time of the future event becomes a past time, it will be the 
    /// next available day to create that event. As such, every time it jumps the 
    /// necessary number of Day units into the future, in order not to be in the 
    /// past anymore. If the time is not reachable the same day (e.g. Event is delayed), 
    /// then an alert is sent to the user. In case of Months, the date of the next event 
    /// will be in X Months from the date of the Event, or as close as possible to this date. 
    /// For example, if the Event is the 31st January 2016, then the next event will be the 
    /// 28th or 29th of February 2016 (Repeat frequency is 1 month). In the next month, the 
    /// programme will reset the date but this time will not look whether there is an 
    /// approaching date like 30th or 31st of a month. 
    /// 
    /// In case of Year, the next event will take place X Year(s) later with the exact 
    /// same date (this including month). In case of a planned event taking place on 29th 
    /// February, repeated yearly, the event will take place the 28th of February the 
    /// following year.
    public enum FrequencyUnit
    {
        [Description("")]
        Undefined = 0,
        /// <summary>
        /// Two-letter codes: Minutes is "MI", so that "MM" is free for Months.
        /// </summary>
        [Description("MI")]
        Minutes = 1,
        [Description("HH")]
        Hours = 2,
        [Description("DD")]
        Days = 3,
        [Description("WW")]
        Weeks = 4,
        /// <summary>
        /// Months and Years clamp to the nearest valid day. For example, 31 January plus 1 month
        /// gives the last day of February, and 29 February plus 1 year gives 28 February.
        /// </summary>
        [Description("MM")]
        Months = 5,
        /// <summary>
        /// FixedMonths "MF" and FixedYears "YF" are separate stored codes from "MM" and "YY". The
        /// summary above does not describe their rule.
        /// </summary>
        [Description("MF")]
        FixedMonths = 6,
        [Description("YY")]
        Years = 7,
        [Description("YF")]
        FixedYears = 8,
    }
}
