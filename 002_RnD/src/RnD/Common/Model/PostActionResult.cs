/*
 * Result shapes returned after an action: a failure flag, a validation result, a map from decimal
 * keys to name-value dictionaries, and optional format, calculation and button results. The
 * generic form types its validation result through IValidationResultDTO, the non-generic one fixes
 * it to InfoFieldValidationResult, and BomPostActionResult adds a second map and a quantity
 * calculation validation result.
 */
namespace RnD.Common.Model
{
    using System.Collections.Generic;

    /// <summary>
    ///  T represents either InfoFieldValidationResult, QuantityCalculationValidationResult or BomQuantityCalculationValidationResult
    /// </summary>
    public class PostActionResult<TValidationResult>
    {
        public bool Failed;
        public IValidationResultDTO<TValidationResult> ValidationResult;
        public Dictionary<decimal, Dictionary<string, object>> Result;
        public FormattedValueDTO FormatResult;
        public CalculationResultDTO CalculationResult;
        public ButtonResultDTO ButtonResult;
    }

    public class PostActionResult
    {
        public bool Failed;
        public InfoFieldValidationResult ValidationResult;
        public Dictionary<decimal, Dictionary<string, object>> Result;
        public FormattedValueDTO FormatResult;
        public CalculationResultDTO CalculationResult;
        public ButtonResultDTO ButtonResult;
    }

    public class BomPostActionResult : PostActionResult
    {
        public Dictionary<decimal, Dictionary<string, object>> QuantityCalculationResult;
        public QuantityCalculationValidationResult QuantityCalculationValidationResult;
    }

    /// <summary>
    /// Here T is both the validation result's type argument and the type of the two nested result
    /// fields.
    /// </summary>
    public class InfoFieldPostActionResult<T>
    {
        public IValidationResultDTO<T> ValidationResult;
        public T PostActionResult;
        public T BomPostActionResult;
        public FormattedValueDTO FormatResult;
        public CalculationResultDTO CalculationResult;
    }
}
