/*
 * Parses the web initialization XML into license, shop and PPV endpoints and keeps the ASF file
 * passed with it. The constructor checks its arguments and reads each element in a fixed order,
 * counting the stage in errorNumber. Any failure becomes an error whose code names that stage.
 * After parsing it requires at least a shop or a PPV URL and logs every value read. All properties
 * are set only in the constructor and are read-only afterwards.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Xml.Linq;

using TORVATRA.Error;
using TORVATRA.Log;
using TORVATRA.Util;
using TORVATRA.Player;
using TORVATRA.Player.AdvancedSystemFormat;

namespace TORVATRA.Player.Data.WWW
{
    /// <summary>
    /// Web初期情報管理クラスです
    /// </summary>
    public class WebInitParam
    {
        /// <summary>
        /// Web初期情報情報を生成します。
        /// </summary>
        /// <param name="xmlText">ＳＷＦから抽出したＸＭＬデータを文字列にしたものを渡してください</param>
        /// <param name="asfObject">ＳＷＦから抽出した初期設定ＸＭＬを伴うＡＳＦオブジェクトを渡してください</param>
        public WebInitParam(string xmlText, IASFFile asfObject)
        {
            if (xmlText == null)
            {
                throw new ArgumentNullAssert("xmlText", 0, _errorType);
            }
            if (string.IsNullOrWhiteSpace(xmlText))
            {
                throw new ArgumentEmptyAssert("xmlText", 0, _errorType);
            }
            if (asfObject == null)
            {
                throw new ArgumentNullAssert("asfObject", 1, _errorType);
            }
            this.ASFObject = asfObject;

            // errorNumber starts at 2, after the two argument numbers, and rises after each item.
            // When an exception escapes, it therefore names the item being read. It reaches 8 once
            // parsing is complete.
            int errorNumber = 2;
            try
            {
                XElement xml = XElement.Parse(xmlText);

                // 各項目の取得
                LicenseUri = new Uri(xml.getValue("license_url"));
                errorNumber++;

                // A blank result leaves ShopUri null instead of failing; the same rule applies to
                // ppv_url below.
                string shopUri = xml.getValue("shop_url", false);
                if( !string.IsNullOrWhiteSpace( shopUri ) )
                {
                    ShopUri = new Uri(shopUri);
                }
                errorNumber++;

                // ショップサクセス URL のリストを取得
                var shopSucUri = from n in xml.Descendants("success_url")
                                 select n;

                // success_url elements are collected at any depth below the root. The list is
                // always created, so it is empty rather than null when there are none. A value
                // that is not an absolute URI makes new Uri throw and fails the whole parse.
                ShopSuccessUri = new List<Uri>();
                foreach (var node in shopSucUri)
                {
                    ((ICollection<Uri>)ShopSuccessUri).Add(new Uri(node.Value));
                }
                errorNumber++;

                string ppvUri = xml.getValue("ppv_url", false);
                if( !string.IsNullOrWhiteSpace( ppvUri ) )
                {
                    PPVUri = new Uri(ppvUri);
                }
                errorNumber++;

                // PPV サクセス URL のリストを取得
                var ppvSucUri = from n in xml.Descendants("success_ppv_url")
                                select n;
                PPVSuccessUri = new List<Uri>();

                 foreach (var node in ppvSucUri)
                 {
                     ((ICollection<Uri>)PPVSuccessUri).Add(new Uri(node.Value));
                 }
                errorNumber++;

                Shop = xml.getValue("shop", false);

                errorNumber++;
            }
            catch (CommonError e)
            {
                // A project error keeps its own last two digits under the stage number:
                // ErrorNumber 305 raised while reading license_url (errorNumber 2) becomes 2*100+5
                // = 205.
                throw new CommonError(e.Message, 
                    _errorType, 
                    errorNumber * 100 + e.ErrorNumber % 100);
            }
            catch (Exception e)
            {
                // Any other exception, such as malformed XML or an invalid URI string, is wrapped
                // as a parse error of XMLValue with number 2.
                throw new ParameterException("XMLValue", 2, e, _errorType, CommonType.PARSE_MISSING);
            }

            // 正常な文字列が渡された場合には最低一つは url を保持しているはず
            if (ShopUri == null && PPVUri == null)
            {
                // This check sits outside the try, so it is reported with errorNumber 8 and is not
                // remapped.
                throw new ParameterEmptyException("login urls", errorNumber, _errorType);
            }

            // A missing optional URI is logged as an empty string; OriginalString logs each URI as
            // it was written in the XML.
            log.Debug("Web初期情報XML");
            log.Debug("LicenseUri:" + LicenseUri.OriginalString);
            log.Debug("ShopUri   :" + (ShopUri == null ? "" : ShopUri.OriginalString));
            foreach ( Uri sucUri in ShopSuccessUri ) log.Debug("ShopSucUri:" + sucUri.OriginalString);
            log.Debug("PPVUri    :" + (PPVUri == null ? "" : PPVUri.OriginalString));
            foreach ( Uri sucUri in PPVSuccessUri ) log.Debug("PPVSuccUri:" + sucUri.OriginalString);
            log.Debug("Shop      :" + Shop);
        }

        /// <summary>
        /// ライセンス取得URLを表すUriを返します。
        /// </summary>
        public Uri LicenseUri { get; private set; }

        /// <summary>
        /// ショップURLを表すUriを返します。
        /// </summary>
        public Uri ShopUri { get; private set; }

        /// <summary>
        /// ショップ成功時のＵＲＩリストを返します。
        /// </summary>
        public IList<Uri> ShopSuccessUri { get; private set; }

        /// <summary>
        /// ＰＰＶ URLを表すUriを返します。
        /// </summary>
        public Uri PPVUri { get; private set; }

        /// <summary>
        /// ＰＰＶ成功時のＵＲＩリストを返します。
        /// </summary>
        public IList<Uri> PPVSuccessUri { get; private set; }

        /// <summary>
        /// ブラウザ起動フラグを返します。
        /// </summary>
        public string Shop { get; private set; }

        /// <summary>
        /// 内部に持っているASFオブジェクトを返します。
        /// </summary>
        public IASFFile ASFObject { get; private set; }

        /// <summary>ログ</summary>
        private static Logger log = new Logger(typeof(WebInitParam));

        /// <summary> エラータイプ </summary>
        private static ErrorCodesAndType _errorType = new ErrorCodesAndType(MajorCode.WWW, MinorCode.Initialize, ProcessType.WEBINIT_PARAM);
    }
}
