/*
 * Validates a DTO and everything reachable from it through DataAnnotations attributes. Properties
 * are walked by reflection, and all failures are gathered into one message that is thrown as a
 * single ValidationException. Also holds two small helpers: an equality check over context keys
 * and rounding of X/Y positions.
 */
namespace RnD.Common.ExtensionMethods
{
    using System;
    using System.Collections;
    using System.Collections.Generic;
    using System.ComponentModel.DataAnnotations;
    using System.Linq;
    using System.Reflection;
    using System.Text;

    using RnD.Common.Attributes;
    using RnD.Common.Interfaces;

    public static class ExtensionMethods
    {
        public static void ValidateData(this BaseDTO aDTO)
        {
            StringBuilder lValidationResults = new StringBuilder();

            // The builder is shared down the whole recursion, so errors from every nested object
            // end up in one message.
            ValidateObject(aDTO, ref lValidationResults);

            if (lValidationResults.Length > 0)
            {
                throw new ValidationException(lValidationResults.ToString());
            }
        }

        private static void ValidateObject(object aInstance, ref StringBuilder aValidationResults)
        {
            if (aInstance == null)
            {
                return;
            }

            PropertyInfo[] lProperties = aInstance.GetType().GetProperties();

            // Child objects are visited before the instance itself is validated, so nested errors
            // appear ahead of their parent's.
            foreach (PropertyInfo lPropertyInfo in lProperties)
            {
                // Skip validation of this property!
                if (lPropertyInfo.GetCustomAttributes<IgnoreValidationAttribute>().Any())
                {
                    continue;
                }

                // Strings are excluded because they are IEnumerable of char; null collections are
                // skipped.
                if (typeof(IEnumerable).IsAssignableFrom(lPropertyInfo.PropertyType) && lPropertyInfo.PropertyType != typeof(string))
                {
                    // Iterate through a IEnumerable!
                    IEnumerable lEnumerable = (IEnumerable)lPropertyInfo.GetValue(aInstance);

                    if (lEnumerable != null)
                    {
                        foreach (var item in lEnumerable)
                        {
                            // Validate a item of IEnumerable
                            ValidateObject(item, ref aValidationResults);
                        }
                    }
                }
                else if (typeof(BaseDTO).IsAssignableFrom(lPropertyInfo.PropertyType))
                {
                    // Validate Object
                    ValidateObject(lPropertyInfo.GetValue(aInstance), ref aValidationResults);
                }
            }

            ValidationContext lValidationContext = new ValidationContext(aInstance, null, null);
            List<ValidationResult> lValidationResult = new List<ValidationResult>();

            // validateAllProperties is true, so range, length and other attributes are checked,
            // not only Required.
            if (Validator.TryValidateObject(aInstance, lValidationContext, lValidationResult, true) == false)
            {
                // The identifier is appended without a line break, so the first message follows it
                // directly; each message then ends with a newline.
                aValidationResults.Append(((BaseDTO)aInstance).GetIdentifier());

                foreach (ValidationResult item in lValidationResult)
                {
                    aValidationResults.AppendLine(item.ErrorMessage);
                }
            }
        }

        public static bool CompareContextKeys(this IConfigurationalEntityWithContext aEntity, IConfigurationalEntityWithContext aEntityToCompareWith)
        {
            // CONTEXT is compared with Equals, while the five keys use ordinal string.Equals,
            // where two nulls count as equal.
            return aEntity.CONTEXT.Equals(aEntityToCompareWith.CONTEXT)
                   && string.Equals(aEntity.CONTEXT_KEY1, aEntityToCompareWith.CONTEXT_KEY1)
                   && string.Equals(aEntity.CONTEXT_KEY2, aEntityToCompareWith.CONTEXT_KEY2)
                   && string.Equals(aEntity.CONTEXT_KEY3, aEntityToCompareWith.CONTEXT_KEY3)
                   && string.Equals(aEntity.CONTEXT_KEY4, aEntityToCompareWith.CONTEXT_KEY4)
                   && string.Equals(aEntity.CONTEXT_KEY5, aEntityToCompareWith.CONTEXT_KEY5);
        }

        public static void RoundPositions(this IHasPosition aObjectInstance)
        {
            // decimal.Round with no mode uses banker's rounding: 2.5 becomes 2 and 3.5 becomes 4.
            aObjectInstance.PositionX = decimal.Round(aObjectInstance.PositionX);
            aObjectInstance.PositionY = decimal.Round(aObjectInstance.PositionY);
        }
    }
    
}
