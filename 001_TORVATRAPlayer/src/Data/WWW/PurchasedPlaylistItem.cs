/*
 * Reads one purchased playlist item from its XML element, clamps the index and part, and shortens
 * the name for display. It also builds the request parameter sets for fetching the following
 * playlist and the item's play information. Setting IsPlay, including once in the constructor,
 * calls a static callback shared by every item.
 */
using System;
using System.Collections.Generic;
using System.Xml.Linq;
using TORVATRA.Util;

namespace TORVATRA.Player.Data.WWW
{
    /// <summary>
    /// 購入動画プレイリスト項目。XMLでは index, name, pid, shop, part 要素を持ちます。
    /// </summary>
    public class PurchasedPlaylistItem : IPlaylistItem
    {
        static readonly int DEFINE_OMIT_TITLE_LETTER = 20;

        private static TORVATRA.Error.ErrorCodesAndType _errorType = new TORVATRA.Error.ErrorCodesAndType(TORVATRA.Error.MajorCode.WWW, TORVATRA.Error.MinorCode.VOD, TORVATRA.Error.ProcessType.CreatePlaylistItem);

        public PurchasedPlaylistItem(IPlaylist parent, XElement item)
        {
            if (parent == null) { throw new Error.ArgumentNullAssert("parent", 0, _errorType); }
            if (item == null) { throw new Error.ArgumentNullAssert("item", 1, _errorType); }

            this.Parent = parent;
            // Assigning through the property runs the shared change callback as soon as each item
            // is created.
            this.IsPlay = true;

            // posNum records which field is being read, from 2 for index to 6 for part, so a
            // failure can be located in the error number.
            int posNum = 2;
            try
            {
                // Negative indexes are clamped to 0.
                this.Index = Math.Max(item.getIntValue("index"), 0);
                posNum++;
                // A missing name becomes an empty string before URL decoding.
                this.Name = StringConvertUtil.UrlDecode(item.getValue("name") ?? "");
                // Names over 20 characters are cut to 20 plus "...", so a 25-character name shows
                // as 23 characters.
                this.ShortName = this.Name.Length > DEFINE_OMIT_TITLE_LETTER ? this.Name.Substring(0, DEFINE_OMIT_TITLE_LETTER) + "..." : this.Name;
                posNum++;
                this.ProductID = item.getValue("pid", true);
                posNum++;
                this.Shop = item.getValue("shop", true);
                posNum++;
                // Part is at least 1, so 0 or a negative value becomes 1.
                this.Part = Math.Max(item.getIntValue("part"), 1);
            }
            catch (Error.CommonError e)
            {
                // Example: a failure while reading shop (posNum 5) with inner number 1234 gives
                // 534; exceptions other than CommonError pass through unchanged.
                throw new Error.CommonError(e.Message, _errorType, posNum * 100 + e.ErrorNumber % 100);
            }
        }

        /// <summary>再生リストの番号</summary>
        public int Index { get; private set; }

        /// <summary>動画名</summary>
        public string Name { get; private set; }

        /// <summary>短縮動画名</summary>
        public string ShortName { get; private set; }

        /// <summary>動画商品ID</summary>
        public string ProductID { get; private set; }

        /// <summary>shop</summary>
        public string Shop { get; private set; }

        /// <summary>パート番号（省略時は1）</summary>
        public int Part { get; private set; }

        /// <summary>再生情報</summary>
        public IPlayInfo PlayInfo { get; set; }

        private bool _isPlay;
        /// <summary>再生可能状況。変わると PlayChackChangedProc を呼びます。</summary>
        public bool IsPlay
        {
            get { return this._isPlay; }
            set
            {
                this._isPlay = value;
                // The callback runs on every assignment, even when the value does not change; its
                // return value is ignored.
                if (PurchasedPlaylistItem.PlayChackChangedProc != null)
                {
                    PurchasedPlaylistItem.PlayChackChangedProc();
                }
            }
        }

        /// <summary>再生可能状況の変化を受け取る処理（null なら通知しません）</summary>
        static public Func<object> PlayChackChangedProc { private get; set; }

        /// <summary>親プレイリスト</summary>
        public IPlaylist Parent { get; private set; }

        /// <summary>
        /// この項目に続くプレイリスト（nextlist）のリクエストパラメータ。isFirst ならこの項目から含めます。
        /// </summary>
        public IDictionary<string, string> getPlaylistRequestParameter(bool isFirst = true)
        {
            IDictionary<string, string> parameter = new Dictionary<string, string>();
            parameter.Add("pid", this.ProductID);
            parameter.Add("shop", this.Shop);
            parameter.Add("index", this.Index.ToString());
            parameter.Add("first", isFirst ? "1" : "0");
            return parameter;
        }

        /// <summary>購入動画の再生情報を取得するリクエストパラメータ</summary>
        public IDictionary<string, string> getPurchasedPlayInfoRequestParameter()
        {
            IDictionary<string, string> parameter = new Dictionary<string, string>();
            parameter.Add("pid", this.ProductID);
            parameter.Add("shop", this.Shop);
            parameter.Add("part", this.Part.ToString());
            return parameter;
        }
    }
}
