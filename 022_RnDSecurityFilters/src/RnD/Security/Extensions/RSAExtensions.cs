/*
 * Reads an RSA public key out of PEM text by walking its DER bytes by hand. LoadPublicKeyPEM
 * strips the armor lines and decodes the Base64. ReadHeader then steps over tag-and-length
 * headers, and ReadInteger pulls out the modulus and then the exponent. Both helpers share one
 * position index, passed by ref, which each moves past what it has read.
 */
using System;
using System.Linq;
using System.Security.Cryptography;

namespace RnD.Security.Extensions
{
    public static class RSAExtensions
    {
        /// <summary>Imports an RSA public key given as PEM: "PUBLIC KEY" (SubjectPublicKeyInfo) or "RSA PUBLIC KEY" (PKCS#1).</summary>
        public static void LoadPublicKeyPEM(this RSACryptoServiceProvider provider, string publicKeyPEM)
        {
            // Lines starting with "-----" (the BEGIN/END armor) and blank lines are dropped; Trim
            // also removes the \r of CRLF text.
            var base64 = string.Concat(publicKeyPEM.Split('\n').Select(l => l.Trim())
                .Where(l => l.Length > 0 && !l.StartsWith("-----")));
            var der = Convert.FromBase64String(base64);
            int pos = 0;
            ReadHeader(der, ref pos, 0x30);
            // A nested SEQUENCE right after the outer one means SubjectPublicKeyInfo; in PKCS#1
            // the next element is already the INTEGER modulus (tag 0x02).
            if (der[pos] == 0x30)
            {
                // SubjectPublicKeyInfo: skip the algorithm identifier; the bit string holds the RSAPublicKey
                pos += ReadHeader(der, ref pos, 0x30);
                ReadHeader(der, ref pos, 0x03);
                // The first content byte of the bit string counts its unused bits, so it is
                // skipped before the inner SEQUENCE.
                pos++;
                ReadHeader(der, ref pos, 0x30);
            }
            var modulus = ReadInteger(der, ref pos);
            var exponent = ReadInteger(der, ref pos);
            provider.ImportParameters(new RSAParameters { Modulus = modulus, Exponent = exponent });
        }

        /// <summary>
        /// Long-form lengths are decoded, e.g. 0x82 0x01 0x0A gives count 2 and length 0x010A =
        /// 266; pos is left at the first content byte.
        /// </summary>
        private static int ReadHeader(byte[] der, ref int pos, byte tag)
        {
            if (der[pos++] != tag)
                throw new CryptographicException("Invalid public key");
            int length = der[pos++];
            if ((length & 0x80) != 0)
            {
                int count = length & 0x7F;
                length = 0;
                for (int i = 0; i < count; i++)
                    length = (length << 8) | der[pos++];
            }
            return length;
        }

        private static byte[] ReadInteger(byte[] der, ref int pos)
        {
            int length = ReadHeader(der, ref pos, 0x02);
            int start = pos;
            pos += length;
            // A DER integer with its high bit set carries a leading 0x00 (a 2048-bit modulus is
            // 257 bytes), so leading zeros are stripped down to one byte, giving RSAParameters
            // unsigned big-endian bytes.
            while (length > 1 && der[start] == 0)
            {
                start++;
                length--;
            }
            var value = new byte[length];
            Array.Copy(der, start, value, 0, length);
            return value;
        }
    }
}
