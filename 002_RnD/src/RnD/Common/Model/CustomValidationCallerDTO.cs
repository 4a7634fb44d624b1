namespace RnD.Common.Model
{
    using Microsoft.VisualBasic.CompilerServices;

    /// <summary>
    /// Used for displaying the validation target
    /// </summary>
    public class CustomValidationCallerDTO
    {
        /// <summary>
        /// ObjectType here is the Microsoft.VisualBasic.CompilerServices type.
        /// </summary>
        public ObjectType Type;

        public decimal Id;

        public string Target;
    }
}
