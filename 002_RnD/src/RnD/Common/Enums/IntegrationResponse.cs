namespace RnD.Common.Enums
{
    /// <summary>
    /// Defines types of integration reponse.
    /// </summary>
    public enum IntegrationResponse
    {
        /// <summary>
        /// Succeeded is zero, so an unset response reads as succeeded.
        /// </summary>
        Succeeded,
        Failed
    }
}
