/*
 * Reads the content ID from an ASF stream's extended content encryption object and hashes it with
 * the file ID into a lowercase hex SHA-1 string. It also copies caption layout values field by
 * field and turns a Uri into a path string. The path form depends on whether the OSVersion
 * singleton reports a Mac. That singleton is set up in the MainViewModel constructor.
 */
using System;
using System.Linq;
using System.Text;
using System.Windows;
using System.Windows.Controls;
using TORVATRA.Cryptography;
using TORVATRA.Environment;
using TORVATRA.Player.AdvancedSystemFormat;
using TORVATRA.Util;
using Microsoft.SilverlightMediaFramework.Core.Accessibility.Captions;
namespace TORVATRA.Player.Silverlight.ViewModel
{
    internal static class CaptionsPresenterViewModelExtensions
    {
        public static String GetCID(this ASFFileStream wmv)
        {
            // Returns null when the stream has no extended content encryption object, and GetHash
            // relies on that null.
            if (wmv.ASFExtendedContentEncryptionObject == null) return null;

            return wmv.ASFExtendedContentEncryptionObject.CID;
        }
        public static String GetHash(this ASFFileStream wmv)
        {
            String cid = wmv.GetCID();
            // The hash needs both parts: a missing CID or a missing file properties object gives
            // null, not a partial hash.
            if ((cid == null) || (wmv.ASFFilePropertiesObject == null)) return null;
            Guid fileId = wmv.ASFFilePropertiesObject.FileID;
            // Hash input is the UTF-8 bytes of the CID followed by the 16 bytes of
            // Guid.ToByteArray, so a 2-character ASCII CID gives 18 input bytes.
            Byte[] contents = Encoding.UTF8.GetBytes(cid).Concat(fileId.ToByteArray()).ToArray();
            Byte[] hash = (new SHA1()).ComputeHash(contents);
            // BitConverter gives pairs like "0A-1F-…"; removing dashes and lowering the case
            // yields 40 hex characters for the 20-byte SHA-1.
            return BitConverter.ToString(hash).Replace("-", "").ToLower();
        }
        public static Length Clone(this Length length)
        {
            return new Length() { Unit = length.Unit, Value = length.Value };
        }
        public static Origin Clone(this Origin origin)
        {
            // Each Length goes through Clone, so the new Origin is built from fresh Length objects
            // rather than the source's own.
            return new Origin() { Left = origin.Left.Clone(), Top = origin.Top.Clone() };
        }
        public static Extent Clone(this Extent extent)
        {
            return new Extent() { Width = extent.Width.Clone(), Height = extent.Height.Clone() };
        }
        public static Padding Clone(this Padding padding)
        {
            return new Padding()
            {
                Left = padding.Left.Clone(),
                Right = padding.Right.Clone(),
                Top = padding.Top.Clone(),
                Bottom = padding.Bottom.Clone()
            };
        }
        public static String ToPath(this Uri uri)
        {
            // On a Mac the percent-encoded AbsolutePath is decoded, so "%20" becomes a space;
            // elsewhere the string the Uri was created from is returned unchanged.
            if (OSVersion.Instance.OSValue == OSVersion.Type.mac)
            {
                return StringConvertUtil.UrlDecode.Invoke(uri.AbsolutePath);
            }
            return  uri.OriginalString;
        }
    }
}
