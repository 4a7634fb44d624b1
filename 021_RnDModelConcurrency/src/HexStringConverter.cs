/*
 * Turns a byte array into uppercase hex text by writing each byte's two precomputed characters
 * into a new string with one 32-bit store.
 */
using System;
using System.Runtime.InteropServices;

namespace RnD.Model.Concurrency
{
    public static class HexStringConverter
    {
        private static readonly uint[] lookupTable = CreateLookupTable();
        /// <summary>
        /// Pinned so that the stored address stays valid for the pointer reads in HexToString.
        /// </summary>
        private static readonly IntPtr lookupTablePtr = GCHandle.Alloc(lookupTable, GCHandleType.Pinned).AddrOfPinnedObject();


        private static uint[] CreateLookupTable()
        {
            var result = new uint[256];
            for (int i = 0; i < 256; i++)
            {
                string s = i.ToString("X2");
                if (BitConverter.IsLittleEndian)
                {
                    // Packs the two UTF-16 digits so that the high digit comes first in memory;
                    // for 0x3A, '3' goes in the low half and 'A' in the high half on little-endian
                    // machines.
                    result[i] = (s[0]) + ((uint)s[1] << 16);
                }
                else
                {
                    result[i] = (s[1]) + ((uint)s[0] << 16);
                }
            }
            return result;
        }

        public static unsafe string HexToString(byte[] bytes)
        {
            var lookupP = (uint*)lookupTablePtr;
            var length = bytes.Length;
            // An empty array gives an empty string; the string's buffer is filled in place, two
            // characters per byte.
            var result = new string('\0', length * 2);

            fixed (byte* bytesP = bytes)
            {
                fixed (char* resultP = result)
                {
                    uint* resultP2 = (uint*)resultP;
                    for (var i = 0; i < length; ++i)
                    {
                        resultP2[i] = lookupP[bytesP[i]];
                    }
                }
            }
            return result;
        }
    }
}
