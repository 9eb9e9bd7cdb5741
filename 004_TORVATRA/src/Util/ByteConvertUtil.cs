/*
 * Encodes text as UTF-8 bytes.
 */
using System.Text;

namespace TORVATRA.Util
{
    /// <summary>
    /// 文字列とバイト列の変換
    /// </summary>
    public static class ByteConvertUtil
    {
        /// <summary>UTF-8 のバイト列にします。</summary>
        public static byte[] ConvertStringToByte(string text)
        {
            // Null is treated as empty and gives an empty array.
            return Encoding.UTF8.GetBytes(text ?? "");
        }
    }
}
