namespace RnD.Common.Model
{
    using RnD.Common.Interfaces;

    /// <summary>
    /// Outcome of a custom validation. Valid and ShowNotification default to false unless set.
    /// </summary>
    public class ValidationResult : BaseDTO, IValidationResultDTO
    {
        /// <summary>
        /// Set to false if validation fails.
        /// </summary>
        public bool Valid { get; set; }

        /// <summary>
        /// Set if you want to change the value of the subject being validated. Default: null
        /// For example, return this value if you want to round it to 2 decimal places
        /// </summary>
        public double? ValueAfterValidation { get; set; }

        /// <summary>
        /// Set to false to stop notification popup.
        /// </summary>
        public bool ShowNotification { get; set; }

        /// <summary>
        /// Set if Valid is false, so user knows what is wrong. Default: null
        /// If Valid is true, you can still give the user some information via notification popup (see ShowNotification). Default: null
        /// </summary>
        public string ValidationMessage { get; set; }

        /// <summary>
        /// Optional choice dialog shown to the user with the result.
        /// </summary>
        public DialogDTO Dialog { get; set; }
    }

    /// <summary>
    /// Also carries the instance that was validated.
    /// </summary>
    public class ValidationResult<T> : ValidationResult, IValidationResultDTO<T>
    {
        public T ValidatedInstance { get; set; }
    }

    /// <summary>
    /// Adds values to write into an info field; SetValue says whether to apply them.
    /// </summary>
    public class InfoFieldValidationResult : ValidationResult, IValidationResultDTO
    {
        public string StringValue;
        public double? NumericValue;
        public bool SetValue;
    }
}
