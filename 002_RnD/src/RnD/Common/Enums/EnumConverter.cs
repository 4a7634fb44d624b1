namespace RnD.Common.Enums
{
    /// <summary>
    /// Static class to convert string preference values to Enums
    /// </summary>
    public static class EnumConverter
    {
        /// <summary>
        /// Convert preference value to its enum value
        /// </summary>
        /// <param name="aPreferenceValue">RqCreateSc preference value</param>
        /// <returns>Enum type</returns>
        public static RqCreateSc ConvertRqCreateSc(string aPreferenceValue)
        {
            // Matching is exact and case-sensitive. Null, an empty string, or any other text gives
            // Undefined rather than an exception.
            switch (aPreferenceValue)
            {
                case "ON REQUEST CREATION":
                    return RqCreateSc.OnRequestCreation;
                case "WHEN INFO AVAILABLE":
                    return RqCreateSc.WhenInfoAvailable;
                case "MANUAL ASSIGNMENT":
                    return RqCreateSc.ManualAssignment;
                default:
                    return RqCreateSc.Undefined;
            }
        }

        /// <summary>
        /// Convert preference value to its enum value
        /// </summary>
        /// <param name="aPreferenceValue">ScCreatePg preference value</param>
        /// <returns>Enum type</returns>
        public static ScCreatePg ConvertScCreatePg(string aPreferenceValue)
        {
            // As with the other converters, unrecognised or null input maps to Undefined.
            switch (aPreferenceValue)
            {
                case "ON SAMPLE CREATION":
                    return ScCreatePg.OnSampleCreation;
                case "WHEN INFO AVAILABLE":
                    return ScCreatePg.WhenInfoAvailable;
                case "MANUAL ASSIGNMENT":
                    return ScCreatePg.ManualAssignment;
                default:
                    return ScCreatePg.Undefined;
            }
        }

        /// <summary>
        /// Convert preference value to its enum value
        /// </summary>
        /// <param name="aPreferenceValue">SdCreateScPg preference value</param>
        /// <returns>Enum type</returns>
        public static SdCreateScPg ConvertSdCreateScPg(string aPreferenceValue)
        {
            // This preference has no "WHEN INFO AVAILABLE" option, so that text falls through to
            // Undefined here.
            switch (aPreferenceValue)
            {
                case "ON STUDY CREATION":
                    return SdCreateScPg.OnStudyCreation;
                case "MANUAL ASSIGNMENT":
                    return SdCreateScPg.ManualAssignment;
                default:
                    return SdCreateScPg.Undefined;
            }
        }

        /// <summary>
        /// Convert preference value to its enum value
        /// </summary>
        /// <param name="aPreferenceValue">WSCreateSc preference value</param>
        /// <returns>Enum type</returns>
        public static WsCreateSc ConvertWsCreateSc(string aPreferenceValue)
        {
            // Text that does not match exactly, including a difference in case or stray spaces,
            // gives Undefined.
            switch (aPreferenceValue)
            {
                case "ON WORKSHEET CREATION":
                    return WsCreateSc.OnWorksheetCreation;
                case "WHEN INFO AVAILABLE":
                    return WsCreateSc.WhenInfoAvailable;
                case "MANUAL ASSIGNMENT":
                    return WsCreateSc.ManualAssignment;
                default:
                    return WsCreateSc.Undefined;
            }
        }
    }
}
