/*
 * Guesses the encoding of raw file bytes and re-encodes them as UTF-8. A leading byte order mark
 * decides first. Without one, the first byte that could start a multi-byte UTF-8 sequence is
 * checked against the bytes after it; if that sequence does not fit, Encoding.Default is assumed.
 */
namespace RnD.Common.Utilities
{
    using System;
    using System.Text;

    public static class EncodingDetector
    {
        public static byte[] GetContentAsUTF8(byte[] aFileContents)
        {
            var lSourceEncoding = GetEncoding(aFileContents, aFileContents.Length);

            // Content judged UTF-8 is returned as the same array without copying; other content is
            // converted into a new array.
            if (!lSourceEncoding.Equals(Encoding.UTF8))
            {
                return Encoding.Convert(lSourceEncoding, Encoding.UTF8, aFileContents);
            }

            return aFileContents;
        }

        private static Encoding GetEncoding(byte[] aSrc, int aLen)
        {
            if (aLen >= 2)
            {
                var srcByte0 = aSrc[0];
                if (srcByte0 == 0xFE && aSrc[1] == 0xFF)
                {
                    return Encoding.BigEndianUnicode;
                }

                // FF FE 00 00 is taken as little-endian UTF-32 before falling back to
                // little-endian UTF-16, since both start with FF FE.
                if (srcByte0 == 0xFF && aSrc[1] == 0xFE)
                {
                    if (aLen > 3 && aSrc[2] == 0 && aSrc[3] == 0)
                    {
                        return Encoding.UTF32;
                    }

                    return Encoding.Unicode;
                }

                if (aLen > 2)
                {
                    if (srcByte0 == 0x2B && aSrc[1] == 0x2F && aSrc[2] == 0x76)
                    {
                        return Encoding.UTF7;
                    }

                    if (srcByte0 == 0xEF && aSrc[1] == 0xBB && aSrc[2] == 0xBF)
                    {
                        return Encoding.UTF8;
                    }

                    // Needs four bytes; the arguments select big-endian UTF-32 with a byte order
                    // mark.
                    if (aLen > 3 && srcByte0 == 0x00 && aSrc[1] == 0x00 && aSrc[2] == 0xFE && aSrc[3] == 0xFF)
                    {
                        return new UTF32Encoding(true, true);
                    }
                }
            }

            // Input shorter than two bytes, or with no recognized mark, goes to the byte-pattern
            // guess.
            return TryGuessEncodingWithoutBOM(aSrc, aLen);
        }

        private static Encoding TryGuessEncodingWithoutBOM(byte[] aSrc, int aLen)
        {
            // Mask mode finds the first byte whose XOR with 0xC0 lies in 2..0x34, which is the
            // range 0xC2..0xF4; for example, 0xE2 ^ 0xC0 = 0x22. Only this first candidate is
            // examined.
            int lIdx = ArrayUtilities.GetIndexOfByte(aSrc, 0xC0, 0, 2, 0x34);

            if (lIdx != -1)
            {
                var toCheck = aSrc[lIdx];

                // A lead byte in 0xC2..0xDF followed by one byte in 0x80..0xBF forms a valid
                // two-byte sequence.
                if (lIdx < aLen - 1)
                {
                    if (toCheck > 0xC1 && toCheck < 0xE0)
                    {
                        var check = aSrc[lIdx + 1];
                        if (check > 0x7F && check < 0xC0) return Encoding.UTF8;
                    }
                }

                if (lIdx < aLen - 2)
                {
                    var check0 = aSrc[lIdx + 2];

                    if (check0 > 0x7F && check0 < 0xC0)
                    {
                        var check1 = aSrc[lIdx + 1];

                        // The three-byte rules narrow the second byte to A0..BF after lead E0 and
                        // to 80..9F after ED; leads E1..EC, EE and EF accept 80..BF.
                        if (
                            (toCheck == 0xE0 && check1 > 0x9F && check1 < 0xC0)
                            || (toCheck > 0xE0 && toCheck < 0xED && check1 > 0x7F && check1 < 0xC0)
                            || (toCheck == 0xED && check1 > 0x7F && check1 < 0xA0)
                            || ((toCheck == 0xEE || toCheck == 0xEF) && check1 > 0x7F && check1 < 0xC0))
                        {
                            return Encoding.UTF8;
                        }
                    }
                }

                if (lIdx < aLen - 3)
                {
                    var check0 = aSrc[lIdx + 2];

                    if (check0 > 0x7F && check0 < 0xC0)
                    {
                        var check1 = aSrc[lIdx + 3];

                        if (check1 > 0x7F && check1 < 0xC0)
                        {
                            check0 = aSrc[lIdx + 1];

                            // Four-byte leads F0..F4 need three continuation bytes, with the
                            // second narrowed to 90..BF after F0 and to 80..8F after F4.
                            if ((toCheck == 0xF0 && check0 > 0x8F && check0 < 0xC0)
                                || (toCheck > 0xF0 && toCheck < 0xF4 && check0 > 0x7F && check0 < 0xC0)
                                || (toCheck == 0xF4 && check0 > 0x7F && check0 < 0x90))
                            {
                                return Encoding.UTF8;
                            }
                        }
                    }
                }
            }

            // Also reached when no candidate byte exists at all, such as pure ASCII input.
            return Encoding.Default;
        }
    }
}
