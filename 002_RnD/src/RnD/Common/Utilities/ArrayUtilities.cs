/*
 * Finds the first byte in an array that equals a value or, in mask mode, whose XOR with a mask
 * lies in [maskMin, maskMax]. Both searches check bytes one by one until the address is 8-byte
 * aligned, then test eight bytes per ulong read, then finish the tail byte by byte. A 64-entry
 * table turns the lowest set bit of a hit into its offset within the word.
 */
namespace RnD.Common.Utilities
{
    public static class ArrayUtilities
    {
        /// <summary>
        /// Built once when the type is initialized; eight entries are set, each holding an offset
        /// from 0 to 7.
        /// </summary>
        static readonly sbyte[] mLookupTable = InitTable();

        static sbyte[] InitTable()
        {
            var lTable = new sbyte[64];
            lTable[0x20] = 7;
            lTable[0x37] = 6;
            lTable[0x2B] = 5;
            lTable[0x27] = 4;
            lTable[0x19] = 3;
            lTable[0x32] = 2;
            lTable[0x14] = 1;
            lTable[0x03] = 0;
            return lTable;
        }

        public static unsafe int GetIndexOfByte(byte[] aSrcArray, byte aByteOrMask, int aStartIdx = 0, int aMaskMin = 0, int aMaskMax = 0)
        {
            // Mask mode is chosen when either bound is nonzero; with both bounds zero the search
            // looks for aByteOrMask itself. For example, mask 0xC0 with range 2..0x34 matches
            // 0xC3, since 0xC3 ^ 0xC0 = 3.
            if (aMaskMin != 0 || aMaskMax != 0)
            {
                if (aMaskMax < aMaskMin)
                {
                    throw new System.ArgumentOutOfRangeException("aMaskMax", aMaskMax,
                        "The value of aMaskMax must be greater or equal to aMaskMin");
                }

                // The count passed is the number of bytes from aStartIdx to the end of the array.
                fixed (byte* ptr = aSrcArray) return IndexOfByteRange(ptr, aByteOrMask, aStartIdx, aSrcArray.Length - aStartIdx, aMaskMin, aMaskMax);
            }
            else
            {
                fixed (byte* ptr = aSrcArray)
                    return IndexOfByte(ptr, aByteOrMask, aStartIdx, aSrcArray.Length - aStartIdx);
            }
        }

        private static unsafe int IndexOfByteRange(byte* src, byte mask, int i, int c, int maskMin, int maskMax)
        {
            byte* pos = src + i;
            // c counts the remaining bytes; the search returns -1 if they run out before alignment
            // is reached.
            while (((long)pos & 7) > 0)
            {
                if (c-- == 0) return -1;
                var tmp = (*pos ^ mask);
                if (tmp >= maskMin && tmp <= maskMax) return (int)(pos - src);
                pos++;
            }
            byte* end;
            ulong lotsOfMask = mask;
            lotsOfMask |= lotsOfMask << 8;
            lotsOfMask |= lotsOfMask << 16;
            lotsOfMask |= lotsOfMask << 32;
            ulong lowerbound = (ulong)maskMin;
            lowerbound |= lowerbound << 8;
            lowerbound |= lowerbound << 16;
            lowerbound |= lowerbound << 32;

            ulong hopefullyOptimized = ((((ulong)(mask - maskMax)) & ~((ulong)mask)) - 1);
            hopefullyOptimized |= hopefullyOptimized << 8;
            hopefullyOptimized |= hopefullyOptimized << 16;
            hopefullyOptimized |= hopefullyOptimized << 32;

            // c & ~7 rounds the remaining count down to whole 8-byte words.
            for (end = pos + (c & ~7); pos < end; pos += 8)
            {
                ulong tmp = (*((ulong*)pos)) ^ lotsOfMask;
                tmp = (tmp - lowerbound | tmp + hopefullyOptimized) & lotsOfMask;
                tmp = tmp - 0x0101010101010101UL & ~tmp & 0x8080808080808080UL;
                if (tmp > 0)
                {
                    // Keeping only the lowest set bit picks the earliest flagged byte on a
                    // little-endian machine.
                    tmp &= (ulong)(-(long)tmp);
                    // Multiplying by the constant and shifting right by 58 leaves a 6-bit index
                    // into the 64-entry table.
                    return ((int)(pos - src) + mLookupTable[(tmp * 0x0218a392cd3d5dbfUL) >> 58]);
                }
            }

            // The tail covers the c & 7 bytes left after the last whole word.
            for (end += c & 7; pos < end; pos++)
            {
                var tmp = (*pos ^ mask);
                if (tmp >= maskMin && tmp <= maskMax) return (int)(pos - src);
            }
            return -1;
        }

        private static unsafe int IndexOfByte(byte* src, byte v, int i, int c)
        {
            byte* pos = src + i;
            while (((long)pos & 7) > 0)
            {
                if (c-- == 0) return -1;
                if (*pos == v) return (int)(pos - src);
                pos++;
            }
            byte* end;
            ulong lotsOfv = v;
            lotsOfv |= lotsOfv << 8;
            lotsOfv |= lotsOfv << 16;
            lotsOfv |= lotsOfv << 32;

            for (end = pos + (c & ~7); pos < end; pos += 8)
            {
                ulong tmp = (*((ulong*)pos)) ^ lotsOfv;
                // Bytes equal to v became zero after the XOR; this expression sets the high bit of
                // zero bytes, and the lowest flag marks a real match.
                tmp = tmp - 0x0101010101010101UL & ~tmp & 0x8080808080808080UL;
                if (tmp > 0)
                {
                    tmp &= (ulong)(-(long)tmp);
                    return ((int)(pos - src) + mLookupTable[(tmp * 0x0218a392cd3d5dbfUL) >> 58]);
                }
            }

            for (end += c & 7; pos < end; pos++)
            {
                if (*pos == v) return (int)(pos - src);
            }
            return -1;
        }
    }
}
