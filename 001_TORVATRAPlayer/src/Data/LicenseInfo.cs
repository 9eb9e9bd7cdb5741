/*
 * Holds a license UID, an optional key and an optional server URI, built either from a
 * license-information XML response or directly from a URI and UID.
 */
using System;
using System.Xml.Linq;
using TORVATRA.Error;
using TORVATRA.Util;

namespace TORVATRA.Player.Data
{
    /// <summary>
    /// ライセンス情報（ライセンスUID、ライセンスキー、ライセンスサーバURI）
    /// </summary>
    public class LicenseInfo
    {
        private static ErrorCodesAndType _errorType = new ErrorCodesAndType(MajorCode.License, MinorCode.Common, ProcessType.LicenseInfo);

        /// <summary>
        /// ライセンス情報取得（dl）の応答XMLから作ります。uid は必須、license_key と license_url は任意です。
        /// </summary>
        public LicenseInfo(string response)
        {
            if (response == null) { throw new ArgumentNullAssert("response", 0, _errorType); }
            XElement xml;
            try
            {
                xml = XElement.Parse(response);
            }
            catch (Exception e)
            {
                // Any parse failure is rethrown as CommonError carrying the raw response text.
                throw new CommonError("XML parse error.", e, _errorType, CommonType.XmlParseError, response);
            }
            this.UID = xml.getValue("uid", true);
            this.Key = xml.getValue("license_key");
            string url = xml.getValue("license_url");
            // A missing or blank URL gives null; a non-blank value that is not an absolute URI
            // makes the Uri constructor throw outside the try.
            this.ServerUri = string.IsNullOrWhiteSpace(url) ? null : new Uri(url);
        }

        /// <summary>
        /// ライセンスサーバURIとライセンスUIDから作ります。
        /// </summary>
        public LicenseInfo(Uri serverUri, string uid)
        {
            // This path leaves Key null.
            this.ServerUri = serverUri;
            this.UID = uid;
        }

        /// <summary>ライセンスUID</summary>
        public string UID { get; private set; }

        /// <summary>ライセンスキー（無ければ null）</summary>
        public string Key { get; private set; }

        /// <summary>ライセンスサーバURI（無ければ null）</summary>
        public Uri ServerUri { get; private set; }
    }
}
