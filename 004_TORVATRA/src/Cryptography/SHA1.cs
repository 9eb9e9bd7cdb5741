/*
 * Implements IHash with the platform's SHA-1, creating and disposing one hasher per call, and
 * returns the 20-byte digest.
 */
namespace TORVATRA.Cryptography
{
    /// <summary>
    /// SHA-1 ハッシュ
    /// </summary>
    public class SHA1 : IHash
    {
        public byte[] ComputeHash(byte[] buffer)
        {
            // The name is fully qualified because this class is also called SHA1.
            using (System.Security.Cryptography.SHA1 sha1 = System.Security.Cryptography.SHA1.Create())
            {
                return sha1.ComputeHash(buffer);
            }
        }
    }
}
