namespace RnD.Common.Enums
{
    /// <summary>
    /// The types of result from the authorisation action.
    /// </summary>
    public enum AuthorizationResult
    {
        /// <summary>
        /// Authorization status not specified.
        /// </summary>
        NotSpecified,

        /// <summary>
        /// The authorisation status: success.
        /// </summary>
        Success,

        /// <summary>
        /// The authorisation status: not authorised
        /// </summary>
        NotAuthorised,

        /// <summary>
        /// The authorisation status: not modifiable in the current context
        /// </summary>
        NotModifiable,

        /// <summary>
        /// The authorisation status: transition
        /// </summary>
        Transition,

        /// <summary>
        /// The authorisation status: object read only
        /// </summary>
        ObjectReadOnly,

        /// <summary>
        /// The authorisation status: no object, i.e. not existing
        /// </summary>
        NoObject,

        /// <summary>
        /// The authorisation status: no access
        /// </summary>
        NoAccess
    }
}
