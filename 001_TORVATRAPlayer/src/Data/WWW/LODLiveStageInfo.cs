/*
 * Playback info for one live performance, parsed from stage-info XML given either as a whole
 * document or as an element already selected. Both constructors end in ParseInfo. It reads stream
 * URLs named url0, url1 and so on, the bitrate range, product and content IDs, watermark, camera
 * name and camera number, tracking the field position for error codes. A result without any URL is
 * rejected. SelectPlayUri is not set here and stays null until assigned from outside.
 */
using System;
using System.Linq;
using System.Xml.Linq;
using System.Collections.Generic;
using TORVATRA.Log;
using TORVATRA.Util;
using TORVATRA.Player.Settings;

namespace TORVATRA.Player.Data.WWW
{
    /// <summary>
    /// AKB48グループ LOD Live用動画再生情報相当
    /// </summary>
    public class LODLiveStageInfo : IPlayInfo
    {
        private static Logger log = new Logger(typeof(LODLiveStageInfo));
        private static TORVATRA.Error.ErrorCodesAndType _errorType = new TORVATRA.Error.ErrorCodesAndType(TORVATRA.Error.MajorCode.WWW, TORVATRA.Error.MinorCode.AKB48GroupLODLive, TORVATRA.Error.ProcessType.URINuvLodSetting);

        /// <summary>
        /// LOD Live用動画公演情報XML文字列パース。
        /// </summary>
        /// <param name="parent">親プレイリストアイテム</param>
        /// <param name="text">動画公演情報XML文字列</param>
        /// <exception cref="TORVATRA.Error.ArgumentNullAssert">
        /// parentが未設定です。
        /// </exception>
        /// <exception cref="TORVATRA.Error.ArgumentEmptyAssert">
        /// 動画公演情報XMLが未設定です。
        /// </exception>
        public LODLiveStageInfo(IPlaylistItem parent, string text)
        {
            if (parent == null) { throw new Error.ArgumentNullAssert("parent", 0, _errorType); }
            // Null text also fails IsNullOrWhiteSpace, so it raises ArgumentEmptyAssert rather
            // than ArgumentNullAssert.
            if (String.IsNullOrWhiteSpace(text)) { throw new Error.ArgumentEmptyAssert("text", 1, _errorType); }

            //XMLから必要情報取出し
            XElement content = null;
            try
            {
                XElement request = XElement.Parse(text);
                // Only the first "content" element, at any depth, is used; any others are ignored.
                content = (from n in request.Descendants("content") select n).FirstOrDefault();
                if (content == null)
                {
                    throw new Error.CommonError("content element is nothing.", _errorType, Error.CommonType.XmlElementNothing);
                }
            }
            catch(Exception e)
            {
                // This catch also takes the CommonError thrown for a missing content element, so
                // callers always see XmlContentParseError with the original as inner exception.
                throw new Error.CommonError("XML parse error.", e, _errorType, Error.CommonType.XmlContentParseError);
            }

            // Runs outside the try, so ParseInfo's own error codes reach the caller unchanged.
            ParseInfo(parent, content);
        }

        /// <summary>
        /// LOD Live用動画公演情報XML要素パース。
        /// </summary>
        /// <param name="parent">親プレイリストアイテム</param>
        /// <param name="info">公演情報要素XML</param>
        /// <exception cref="TORVATRA.Error.ArgumentNullAssert">
        /// parent又は公演情報要素XMLが未設定です。
        /// </exception>
        public LODLiveStageInfo(IPlaylistItem parent, XElement info)
        {
            if (parent == null) { throw new Error.ArgumentNullAssert("parent", 0, _errorType); }
            if (info == null) { throw new Error.ArgumentNullAssert("info", 1, _errorType); }

            ParseInfo(parent, info);
        }

        /// <summary>
        /// Public, so it can be called again on an existing object; it replaces Parent and PlayUris
        /// and overwrites each field it manages to read.
        /// </summary>
        public void ParseInfo(IPlaylistItem parent, XElement info)
        {
            if (parent == null) { throw new Error.ArgumentNullAssert("parent", 0, _errorType); }
            if (info == null) { throw new Error.ArgumentNullAssert("info", 1, _errorType); }

            this.Parent = parent;

            //アイテム設定
            this.PlayUris = new List<IPlayUri>();

            // posNum is 3 while url_size is read, 4 for the URLs, then 5 min_rate, 6 max_rate, 7
            // pid, 8 cid, 9 watermark, 10 cam_name and 11 camno.
            int posNum = 2;
            try
            {
                posNum++;
                int urlArrayNum = XMLUtil.getIntValue(info, "url_size", true);
                posNum++;
                // A url_size of 3 reads url0, url1 and url2, each required. A zero or negative
                // size reads none and ends in the empty-list check below.
                for (int i = 0; i < urlArrayNum; i++)
                {
                    string url = "url" + i;
                    // Each URL becomes a StreamingPlayUri with 0 as its second argument. A string
                    // that is not an absolute URI throws UriFormatException, which is reported as
                    // XmlContentParseError.
                    this.PlayUris.Add(new StreamingPlayUri(new Uri(XMLUtil.getValue(info, url, true)), 0));
                }
                posNum++;
                this.MinRate = XMLUtil.getIntValue(info, "min_rate", true);
                posNum++;
                this.MaxRate = XMLUtil.getIntValue(info, "max_rate", true);
                posNum++;
                this.ProductID = XMLUtil.getValue(info, "pid", true);
                posNum++;
                this.ContentID = XMLUtil.getValue(info, "cid", true);
                posNum++;
                this.Watermark = XMLUtil.getValue(info, "watermark", false);
                // The optional text fields fall back to "", so Watermark and CamName are never
                // null after a successful parse.
                if (this.Watermark == null)
                {
                    this.Watermark = "";
                }
                posNum++;
                this.CamName = XMLUtil.getValue(info, "cam_name", false);
                if (this.CamName == null)
                {
                    this.CamName = "";
                }
                posNum++;
                this.CamNo = XMLUtil.getIntValue(info, "camno", true);
                posNum++;

            }
            catch (Error.CommonError e)
            {
                // The inner code keeps its last two digits under the position as hundreds; a
                // missing "cid" (8) with inner number 1203 gives 803.
                throw new Error.CommonError(e.Message, _errorType, posNum * 100 + e.ErrorNumber % 100);
            }
            catch (Exception e)
            {
                throw new Error.CommonError("XML parse error.", e, _errorType, Error.CommonType.XmlContentParseError);
            }

            if (this.PlayUris.Count == 0)
            {
                // Position 30 is what is reported when the URL list is empty.
                throw new Error.ArgumentEmptyAssert("Play urls", 30, _errorType);
            }

            log.Debug("AKB48グループ LOD Live用 公演情報XML");
            log.Debug("url_size :" + this.PlayUris.Count);
            foreach (IPlayUri n in this.PlayUris)
            {
                log.Debug("url      :" + n.Url.ToString());
            }
            log.Debug("min_rate :" + this.MinRate);
            log.Debug("max_rate :" + this.MaxRate);
            log.Debug("pid      :" + this.ProductID);
            log.Debug("cid      :" + this.ContentID);
            log.Debug("watermark:" + this.Watermark);
        }

        #region IPlayInfo メンバー
        /// <summary>
        /// 再生に使用するURI
        /// </summary>
        public IPlayUri SelectPlayUri { get; set; }

        /// <summary>
        /// 使用可能なビットレート最小値（単位はkbps）
        /// </summary>
        public int MinRate { get; private set; }

        /// <summary>
        /// 使用可能なビットレート最大値（単位はkbps）
        /// </summary>
        public int MaxRate { get; private set; }

        /// <summary>
        /// 動画商品ID
        /// </summary>
        public string ProductID { get; private set; }

        /// <summary>
        /// 動画提供者ID
        /// </summary>
        public string ContentID { get; private set; }

        /// <summary>
        /// ウォーターマーク
        /// </summary>
        public string Watermark { get; private set; }

        /// <summary>
        /// プレイリストのURIの一覧
        /// </summary>
        public IList<IPlayUri> PlayUris { get; private set; }

        /// <summary>
        /// カメラ名
        /// </summary>
        public string CamName { get; private set; }

        /// <summary>
        /// カメラ番号
        /// </summary>
        public int CamNo { get; private set; }

        /// <summary>
        /// 親プレイリストアイテム
        /// </summary>
        public IPlaylistItem Parent { get; private set; }
        #endregion
    }
}
