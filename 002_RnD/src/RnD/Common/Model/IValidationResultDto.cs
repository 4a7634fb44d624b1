namespace RnD.Common.Model
{
    /// <summary>
    /// Interface for validation result DTO.
    /// </summary>
    public interface IValidationResultDTO
    {
        /// <summary>
        /// ValueAfterValidation is nullable, so a result may carry no adjusted value.
        /// </summary>
        bool Valid { get; set; }

        double? ValueAfterValidation { get; set; }

        bool ShowNotification { get; set; }

        string ValidationMessage { get; set; }
        /// <summary>
        /// Optional dialog for the client together with the message.
        /// </summary>
        DialogDTO Dialog { get; set; }
    }

    /// <summary>
    /// Interface for validation result DTO including validated instance.
    /// </summary>
    /// <typeparam name="T">
    /// The validated instance.
    /// </typeparam>
    public interface IValidationResultDTO<T>: IValidationResultDTO
    {
        /// <summary>
        /// Carries the instance that was validated along with the result.
        /// </summary>
        T ValidatedInstance { get; set; }
    }
}
