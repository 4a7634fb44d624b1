/*
 * Extracts the text between the first occurrence of a begin tag and the next end tag after it,
 * using ordinal comparison.
 */
namespace RnD.Common
{
    using System;

    public static class StringHelpers
    {
        public static string TextBetween(string aText, string aBeginTag, string aEndTag)
        {
            int lBeginIndex = aText.IndexOf(aBeginTag, StringComparison.Ordinal);

            if (lBeginIndex > -1)
            {
                lBeginIndex += aBeginTag.Length;

                // The end tag is searched only after the begin tag, so "a[b]c" with "[" and "]"
                // gives "b"; a missing tag yields an empty string.
                int lEndIndex = aText.IndexOf(aEndTag, lBeginIndex, StringComparison.Ordinal);

                if (lEndIndex > -1)
                {
                    return aText.Substring(lBeginIndex, lEndIndex - lBeginIndex);
                }
            }

            return string.Empty;
        }
    }

}
