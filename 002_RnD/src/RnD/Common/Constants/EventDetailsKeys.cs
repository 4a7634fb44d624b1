namespace RnD.Common.Constants
{
    /// <summary>
    /// Event details dictionary keys
    /// </summary>
    public static class EventDetailsKeys
    {
        /// <summary>
        /// Custom event handler function name key
        /// </summary>
        public const string CustomEventHandlerFunctionName = "CustomEventHandlerFunctionName";

        /// <summary>
        /// Equipment intervention object unique identifier
        /// </summary>
        public const string EquipmentInterventionId = "InterventionId";      
    }
}
