using System.ComponentModel;

namespace RnD.Common.Enums
{
    /// <summary>
    /// Specifies the type of repeat frequency.
    /// </summary>
    /// Always (A) - the programme must create the next event as soon as the current event is created.
    /// Once (O) - the programme must create the next event as soon as the current event is completed.
    /// Manual (N) - the programme does not automatically create the next event. The next event is created manually by the user.
    /// Time based (T) - the programme must create the next event at the fixed time (specified by FrequencyFactor and FrequencyUnit).
    /// Count based (S) - the programme must create the next event after the specified amount (specified by FrequencyFactor) of events have been completed. Example: a service that is executed every 10 cycles.
    /// Custom (C) - the programme must create the next event based on specific calculation logic that was defined by users.
    public enum FrequencyType
    {
        /// <summary>
        /// Undefined is stored as a single space here, not as the empty Description the other enums
        /// use. Comparisons must keep that space.
        /// </summary>
        [Description(" ")]
        Undefined = 0,
        /// <summary>
        /// The letter codes do not all follow the names. Manual is "N", and CountBased is "S",
        /// because "C" is taken by Custom.
        /// </summary>
        [Description("A")]
        Always = 1,
        [Description("O")]
        Once = 2,
        [Description("N")]
        Manual = 3,
        /// <summary>
        /// Only TimeBased uses FrequencyUnit to set its interval. CountBased uses only
        /// FrequencyFactor, as a number of completed events.
        /// </summary>
        [Description("T")]
        TimeBased = 4,
        [Description("S")]
        CountBased = 5,
        [Description("C")]
        Custom = 6,
        /// <summary>
        /// Frequencies of specification info profiles and parameter spec sets (020); no caller shows their letter codes, so the codes are the names.
        /// </summary>
        [Description("Measurement")] Measurement = 7,
        [Description("INFOFIELD_LEVEL")] INFOFIELD_LEVEL = 8,
        [Description("Continuous")] Continuous = 9,
        [Description("Batch")] Batch = 10,
        [Description("Single")] Single = 11,
        [Description("Multiple")] Multiple = 12,
        [Description("SPECIFICATION")] SPECIFICATION = 13,
        [Description("MATERIAL_SPECIFICATION")] MATERIAL_SPECIFICATION = 14,
        [Description("Latest")] Latest = 15,
        [Description("FreeValue")] FreeValue = 16,
        /// <summary>
        /// A spec set added by hand to a specification's parameter grid (the only kind 014's grid operations remove).
        /// </summary>
        Static = 7,
    }
}
