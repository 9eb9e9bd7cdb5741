/*
 * Parses a purchased video's play-information XML into content and product IDs, an optional
 * license server URI, an MP4 flag and a non-empty list of streaming URIs, with the first URI
 * selected for playback.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Xml.Linq;
using TORVATRA.Util;

namespace TORVATRA.Player.Data.WWW
{
    /// <summary>
    /// 購入動画の再生情報。応答XMLでは cid, pid, license_url, mp4（1でMP4）要素と、
    /// url 要素（bitrate 属性はkbps）を1つ以上持ちます。
    /// </summary>
    public class PurchasedPlayInfo : IPlayInfo
    {
        private static TORVATRA.Error.ErrorCodesAndType _errorType = new TORVATRA.Error.ErrorCodesAndType(TORVATRA.Error.MajorCode.WWW, TORVATRA.Error.MinorCode.VOD, TORVATRA.Error.ProcessType.IPlayInfo);

        public PurchasedPlayInfo(IPlaylistItem parent, string text)
        {
            if (parent == null) { throw new Error.ArgumentNullAssert("parent", 0, _errorType); }
            if (String.IsNullOrWhiteSpace(text)) { throw new Error.ArgumentEmptyAssert("text", 1, _errorType); }

            this.Parent = parent;
            // Malformed XML is not wrapped here; the exception from XElement.Parse reaches the
            // caller.
            XElement xml = XElement.Parse(text);
            this.ContentID = xml.getValue("cid", true);
            this.ProductID = xml.getValue("pid", true);
            string license = xml.getValue("license_url");
            this.LisenseServerUri = string.IsNullOrWhiteSpace(license) ? null : new Uri(license);
            // Only the exact text "1" sets the flag; a missing element or any other value gives
            // false.
            this.IsFlagMP4 = "1".Equals(xml.getValue("mp4"));
            // Descendants finds url elements at any depth; each becomes a StreamingPlayUri, whose
            // bitrate parsing can throw.
            this.PlayUris = xml.Descendants("url").Select(u => (IPlayUri)new StreamingPlayUri(u)).ToList();
            // An empty list is rejected here so that the index 0 selection below always has an
            // element.
            if (this.PlayUris.Count == 0) { throw new Error.ArgumentEmptyAssert("Play urls", 1, _errorType); }
            this.SelectPlayUri = this.PlayUris[0];
        }

        /// <summary>再生に使用するURI</summary>
        public IPlayUri SelectPlayUri { get; set; }

        /// <summary>再生URIの一覧</summary>
        public IList<IPlayUri> PlayUris { get; private set; }

        /// <summary>親プレイリストアイテム</summary>
        public IPlaylistItem Parent { get; private set; }

        /// <summary>動画提供者ID</summary>
        public string ContentID { get; private set; }

        /// <summary>動画商品ID</summary>
        public string ProductID { get; private set; }

        /// <summary>MP4の動画か</summary>
        public bool IsFlagMP4 { get; private set; }

        /// <summary>ライセンスサーバURI</summary>
        public Uri LisenseServerUri { get; set; }
    }
}
