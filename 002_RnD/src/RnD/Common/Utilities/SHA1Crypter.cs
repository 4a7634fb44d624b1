/*
 * Hashes a file's contents with SHA-1 by streaming it from disk, and returns the digest as 40
 * lowercase hex characters.
 */
namespace RnD.Common.Utilities
{
    using System;
    using System.Security.Cryptography;

    public static class SHA1Crypter
    {
        public static string ComputeSHA1Hash(string aFilePath)
        {
            using (var fs = new System.IO.FileStream(aFilePath, System.IO.FileMode.Open, System.IO.FileAccess.Read))
            using (var sha1 = new SHA1CryptoServiceProvider())
            {
                sha1.ComputeHash(fs);
                // BitConverter yields "AB-CD-..."; the dashes are removed and the letters lowered.
                return BitConverter.ToString(sha1.Hash).Replace("-", "").ToLower();
            }
        }
    }
}
