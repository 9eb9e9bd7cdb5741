/*
 * Opens a file read-only and checks that it begins with the ASF header object. The constructor
 * then walks the header's child objects once, identifying each by its GUID. File properties and
 * extended content encryption children are parsed by the two classes below, and the content
 * description child is reduced to its description string. Properties stay null when their child is
 * absent. The stream is rewound afterwards, so callers read from the first byte as with any
 * FileStream.
 */
using System;
using System.IO;
using System.Linq;
using System.Text;
using System.Text.RegularExpressions;
using TORVATRA.Error;

namespace TORVATRA.Player.AdvancedSystemFormat
{
    /// <summary>
    /// ASFファイルの読み込みストリーム。開く時にヘッダオブジェクトを読み、
    /// ファイルプロパティ（ファイルID）、拡張コンテンツ暗号化（CIDとライセンスサーバURI）、
    /// コンテンツ説明（説明文）の各オブジェクトを取り出します。
    /// </summary>
    public class ASFFileStream : FileStream, IASFFile
    {
        private static readonly Guid HeaderObjectGuid = new Guid("75B22630-668E-11CF-A6D9-00AA0062CE6C");
        private static readonly Guid ContentDescriptionObjectGuid = new Guid("75B22633-668E-11CF-A6D9-00AA0062CE6C");
        private static ErrorCodesAndType _errorType = new ErrorCodesAndType(MajorCode.Local, MinorCode.DLWMV, ProcessType.ASFFileStream);

        /// <summary>
        /// ファイルを共有読み込みで開き、ヘッダを読みます。
        /// </summary>
        /// <exception cref="ParameterException">ASFのヘッダオブジェクトで始まっていない</exception>
        public ASFFileStream(string path)
            : base(path, FileMode.Open, FileAccess.Read, FileShare.ReadWrite)
        {
            // The reader is not disposed, because disposing a BinaryReader closes the stream it
            // wraps, which is this object.
            BinaryReader reader = new BinaryReader(this);
            // The header object needs 30 bytes: a 16-byte GUID, an 8-byte size, a 4-byte child
            // count and the 2 reserved bytes read below.
            if (Length < 30 || new Guid(reader.ReadBytes(16)) != HeaderObjectGuid)
            {
                // Disposing here releases the file handle, since a throwing constructor leaves the
                // caller no instance to dispose.
                Dispose();
                throw new ParameterException("path", 0, _errorType, CommonType.FileNotWMV, path);
            }
            reader.ReadUInt64();
            uint count = reader.ReadUInt32();
            reader.ReadBytes(2);

            // Each child starts with a 24-byte GUID and size; the loop stops at the declared count
            // or when fewer than 24 bytes remain.
            for (uint i = 0; i < count && Position + 24 <= Length; i++)
            {
                Guid guid = new Guid(reader.ReadBytes(16));
                ulong size = reader.ReadUInt64();
                // The payload is the size minus its 24-byte prefix; a declared size under 24 reads
                // nothing, and ReadBytes returns fewer bytes near the end of the file.
                byte[] data = reader.ReadBytes((int)Math.Max(0, (long)size - 24));
                // A GUID seen twice replaces the earlier result; unknown children are skipped once
                // their payload has been consumed.
                if (guid == ASFFilePropertiesObject.ObjectGuidValue) ASFFilePropertiesObject = new ASFFilePropertiesObject(size, data);
                else if (guid == ASFExtendedContentEncryptionObject.ObjectGuidValue) ASFExtendedContentEncryptionObject = new ASFExtendedContentEncryptionObject(size, data);
                else if (guid == ContentDescriptionObjectGuid) Description = ReadDescription(data);
            }
            Position = 0;
        }

        /// <summary>ファイルプロパティオブジェクト（無ければ null）</summary>
        public ASFFilePropertiesObject ASFFilePropertiesObject { get; private set; }

        /// <summary>拡張コンテンツ暗号化オブジェクト（暗号化されていなければ null）</summary>
        public ASFExtendedContentEncryptionObject ASFExtendedContentEncryptionObject { get; private set; }

        /// <summary>ストリームが再生データを補う必要があるか（ASFファイルはそのまま再生できるので false）</summary>
        public bool CanSupplementData { get { return false; } }

        /// <summary>コンテンツＩＤ</summary>
        public string CID { get { return ASFExtendedContentEncryptionObject == null ? null : ASFExtendedContentEncryptionObject.CID; } }

        /// <summary>ライセンスサーバＵＲＩ</summary>
        public string LicenseServerUri { get { return ASFExtendedContentEncryptionObject == null ? null : ASFExtendedContentEncryptionObject.LicenseServerUri; } }

        /// <summary>コンテンツ説明の説明文</summary>
        public string Description { get; private set; }

        private static string ReadDescription(byte[] data)
        {
            // タイトル、作者、著作権、説明、評価の長さ（各2バイト）に続いて、その順にUTF-16の文字列
            int offset = 10 + BitConverter.ToUInt16(data, 0) + BitConverter.ToUInt16(data, 2) + BitConverter.ToUInt16(data, 4);
            // Example: lengths 8, 4, 0 and 12 give offset 10 + 8 + 4 + 0 = 22, and the 12 bytes
            // there decode to six UTF-16 characters before trailing NULs are trimmed.
            return Encoding.Unicode.GetString(data, offset, BitConverter.ToUInt16(data, 6)).TrimEnd('\0');
        }
    }

    /// <summary>
    /// ASFのファイルプロパティオブジェクト
    /// </summary>
    public class ASFFilePropertiesObject : IASFObject
    {
        internal static readonly Guid ObjectGuidValue = new Guid("8CABDCA1-A947-11CF-8EE4-00C00C205365");

        internal ASFFilePropertiesObject(ulong size, byte[] data)
        {
            ObjectSize = size;
            Data = data;
            // The file ID is the first 16 bytes of the payload; a payload shorter than that makes
            // the ArraySegment constructor throw.
            FileID = new Guid(new ArraySegment<byte>(data, 0, 16).ToArray());
        }

        public Guid ObjectGuid { get { return ObjectGuidValue; } }
        public ulong ObjectSize { get; private set; }
        public byte[] Data { get; private set; }

        /// <summary>ファイルＩＤ</summary>
        public Guid FileID { get; private set; }
    }

    /// <summary>
    /// ASFの拡張コンテンツ暗号化オブジェクト。データはDRMヘッダのXML（UTF-16）です。
    /// </summary>
    public class ASFExtendedContentEncryptionObject : IASFObject
    {
        internal static readonly Guid ObjectGuidValue = new Guid("298AE614-2622-4C17-B935-DAE07EE9289C");

        internal ASFExtendedContentEncryptionObject(ulong size, byte[] data)
        {
            ObjectSize = size;
            Data = data;
            // The payload is a 4-byte byte count followed by the UTF-16 header text; the count is
            // capped to the bytes present, so a 100-byte payload declaring 200 decodes 96.
            string header = Encoding.Unicode.GetString(data, 4, (int)Math.Min(BitConverter.ToUInt32(data, 0), (uint)data.Length - 4));
            CID = Element(header, "CID");
            LicenseServerUri = Element(header, "LA_URL");
        }

        public Guid ObjectGuid { get { return ObjectGuidValue; } }
        public ulong ObjectSize { get; private set; }
        public byte[] Data { get; private set; }

        /// <summary>コンテンツＩＤ</summary>
        public string CID { get; private set; }

        /// <summary>ライセンスサーバＵＲＩ</summary>
        public string LicenseServerUri { get; private set; }

        private static string Element(string xml, string name)
        {
            // The non-greedy match returns the first element with exactly that tag, across line
            // breaks; a tag carrying attributes does not match and yields null.
            Match m = Regex.Match(xml, "<" + name + ">(.*?)</" + name + ">", RegexOptions.Singleline);
            return m.Success ? m.Groups[1].Value.Trim() : null;
        }
    }
}
