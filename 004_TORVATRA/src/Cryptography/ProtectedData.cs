/*
 * Encrypts and decrypts byte arrays with AES using the defaults of Aes.Create. The key is the
 * SHA-256 hash of the given key bytes, so a key of any length yields a 256-bit key. Protect
 * outputs a fresh random 16-byte IV followed by the ciphertext, and Unprotect reads that IV back
 * from the front.
 */
using System;
using System.IO;
using System.Linq;
using System.Security.Cryptography;

namespace TORVATRA.Cryptography
{
    /// <summary>
    /// 鍵で暗号化したデータ。AES-256（鍵は与えた鍵のSHA-256）で、先頭16バイトがIVです。
    /// </summary>
    public static class ProtectedData
    {
        public static byte[] Protect(byte[] data, byte[] key)
        {
            using (Aes aes = Create(key))
            {
                // A new IV on each call means equal data encrypts to different bytes.
                aes.GenerateIV();
                using (ICryptoTransform encryptor = aes.CreateEncryptor())
                {
                    // The IV is placed first; for example, 20 bytes of data pad to 32 bytes of
                    // ciphertext, giving 48 bytes in all.
                    return aes.IV.Concat(encryptor.TransformFinalBlock(data, 0, data.Length)).ToArray();
                }
            }
        }

        public static byte[] Unprotect(byte[] encryptedData, byte[] key)
        {
            using (Aes aes = Create(key))
            {
                // The first 16 bytes are the IV that Protect wrote.
                aes.IV = encryptedData.Take(16).ToArray();
                using (ICryptoTransform decryptor = aes.CreateDecryptor())
                {
                    // The IV bytes are skipped. A wrong key or damaged data normally fails the
                    // padding check with a CryptographicException.
                    return decryptor.TransformFinalBlock(encryptedData, 16, encryptedData.Length - 16);
                }
            }
        }

        private static Aes Create(byte[] key)
        {
            Aes aes = Aes.Create();
            // The hash object is disposed as soon as the key is derived.
            using (SHA256 sha256 = SHA256.Create()) { aes.Key = sha256.ComputeHash(key); }
            return aes;
        }
    }
}
