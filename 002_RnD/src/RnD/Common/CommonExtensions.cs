/*
 * Exposes StringHelpers.TextBetween as a string extension, so callers can write
 * text.TextBetween(begin, end).
 */
namespace RnD.Common
{
    public static class CommonExtensions
    {
        public static string TextBetween(this string aText, string aBeginTag, string aEndTag)
        {
            return StringHelpers.TextBetween(aText, aBeginTag, aEndTag);
        }

    }
}
