/*
 * Parses an update-and-notice XML string into an ordered list of messages and links, plus two
 * flags: whether an update exists and whether it is mandatory. Every descendant element is visited
 * in document order. "message" text is URL-decoded and stored as a string, "link" text is stored
 * as a Uri, and "is_update" and "update_must" set the flags. The original text is kept in XMLText,
 * and the parsed result is written to the debug log.
 */
using System;
using System.Collections.Generic;
using System.Xml.Linq;
using TORVATRA.Log;
using TORVATRA.Util;

namespace TORVATRA.Player.Data.Local
{
    /// <summary>
    /// アップデート・お知らせ情報
    /// </summary>
    public class LocalPlayerInfo
    {
        private static Logger log = new Logger(typeof(LocalPlayInfo));
        private static TORVATRA.Error.ErrorCodesAndType _errorType = new TORVATRA.Error.ErrorCodesAndType(TORVATRA.Error.MajorCode.WWW, TORVATRA.Error.MinorCode.VOD, TORVATRA.Error.ProcessType.CreateLocalPlayerInfo);

        /// <summary>
        /// XML文字列パース。
        /// </summary>
        /// <param name="text">アップデート・おしらせXML文字列</param>
        /// <exception cref="TORVATRA.Error.ArgumentNullAssert">
        /// 引数がNULLです。
        /// </exception>
        /// <exception cref="TORVATRA.Error.ArgumentEmptyAssert">
        /// 引数が空文字です。
        /// </exception>
        public LocalPlayerInfo(string text)
        {
            // Null and blank text are rejected before parsing; malformed XML is not caught here,
            // so the exception from XElement.Parse reaches the caller.
            if (text == null) { throw new Error.ArgumentNullAssert("text", 0, _errorType); }
            if (String.IsNullOrWhiteSpace(text)) { throw new Error.ArgumentEmptyAssert("text", 0, _errorType); }

            this.XMLText = text;

            this.Contents = new List<object>();
            XElement xml = XElement.Parse(text);
            // Descendants walks the whole tree, not only direct children, so these element names
            // are found at any depth.
            foreach (XElement n in xml.Descendants())
            {
                if (n.Name == null) { continue; }
                if (String.IsNullOrWhiteSpace(n.Name.LocalName)) { continue; }
                switch (n.Name.LocalName)
                {
                    case "message":
                        // Messages and links share one list in the order they appear, so a caller
                        // tells them apart only by type, string or Uri.
                        this.Contents.Add(TORVATRA.Util.StringConvertUtil.UrlDecode(n.Value));
                        break;
                    case "link":
                        try
                        {
                             // A link that is not a valid absolute URI is dropped without logging,
                             // so Contents can hold fewer links than the XML has.
                             this.Contents.Add(new Uri(n.Value));
                        }
                        catch (Exception)
                        {
                            //何もしない。
                        }
                        break;
                    case "is_update":
                        // Only the exact text "1" gives true; "true", " 1" or empty text give
                        // false, and if the element repeats, the last one wins.
                        this.isUpdate = "1".Equals(n.Value);
                        break;
                    case "update_must":
                        this.updateMust = "1".Equals(n.Value);
                        break;
                    default:
                        break;
                }
            }

            log.Debug("お知らせ・アップデート情報XML");
            foreach (object o in this.Contents)
            {
                if (o is string)
                {
                    log.Debug("message  :" + (string)o);
                }
                else if (o is Uri)
                {
                    log.Debug("link     :" + ((Uri)o).OriginalString);
                }
            }
            log.Debug("isUpdate :" + this.isUpdate);
            log.Debug("updatmust:" + this.updateMust);
        }

        /// <summary>
        /// お知らせ・アップデートXMLの内容リスト。
        /// </summary>
        /// <remarks>
        /// 内容は下記の通り。
        /// お知らせメッセージ本文：テキスト
        /// お知らせ内のリンク：URI
        /// </remarks>
        public IList<object> Contents { get; private set; }

        /// <summary>
        /// アップデートの有無。
        /// </summary>
        public bool isUpdate { get; private set; }

        /// <summary>
        /// アップデート必須の有無。
        /// </summary>
        public bool updateMust { get; private set; }

        /// <summary>
        /// 確認に使用したテキスト。
        /// </summary>
        public string XMLText { get; private set; }
    }
}
