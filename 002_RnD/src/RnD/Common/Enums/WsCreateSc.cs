namespace RnD.Common.Enums
{
    /// <summary>
    /// This is the list of values allowed for the attribute WS_CREATE_SC for Layout Tables
    /// </summary>
    public enum WsCreateSc
    {
        /// <summary>
        /// Explicit zero marks no value set, so a default-initialised field reads as Undefined
        /// rather than a real choice.
        /// </summary>
        Undefined = 0,
        /// <summary>
        /// The scripting API's default: no creation rule is forced, so the template's own rule applies.
        /// </summary>
        NormalCreation = Undefined,
        /// <summary>
        /// After Worksheet creation
        /// </summary>
        OnWorksheetCreation,
        /// <summary>
        /// When info is available
        /// </summary>
        WhenInfoAvailable,
        /// <summary>
        /// Manual assignment
        /// </summary>
        ManualAssignment
    }
}
