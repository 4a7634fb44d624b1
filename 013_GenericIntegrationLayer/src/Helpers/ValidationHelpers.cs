/*
 * Flattens model-binding failures into one message string for an error response.
 */
using System.Linq;
using System.Web.Http.ModelBinding;

namespace GenericIntegrationLayer.Helpers
{
    public static class ValidationHelpers
    {
        public static string GetValidationErrors(this ModelStateDictionary modelState)
        {
            var result = string.Join("; ", modelState.Values
                .SelectMany(v => v.Errors)
                .Select(e => e.ErrorMessage));

            // Exception messages are appended directly after the error-message list with no
            // separator. For example, errors "A" and "B" plus exception "X" give "A; BX".
            result += string.Join("; ", modelState.Values
                .SelectMany(v => v.Errors)
                .Where(x => x.Exception != null && x.Exception.Message != null)
                .Select(e => e.Exception.Message));

            return result;
        }
    }
}
