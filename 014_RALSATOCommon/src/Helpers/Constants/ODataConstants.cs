/*
 * Holds MaximumPageSize as the const 50; consuming assemblies copy the value at compile time.
 */
namespace RALSATO.Common.Helpers.Constants
{
    public static class ODataConstants
    {
        public const int MaximumPageSize = 50;
    }
}
