/*
 * Builds the purchased-video playlist from one or more XML pages: the constructor loads the first
 * page and Add appends later ones, creating one PurchasedPlaylistItem per item element.
 * IsEndOfList reports whether the last page added nothing.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Xml.Linq;

namespace TORVATRA.Player.Data.WWW
{
    /// <summary>
    /// 購入動画プレイリスト。XMLの item 要素ごとに1項目です。
    /// </summary>
    public class PurchasedPlaylist : IPlaylist
    {
        private static TORVATRA.Error.ErrorCodesAndType _errorType = new TORVATRA.Error.ErrorCodesAndType(TORVATRA.Error.MajorCode.WWW, TORVATRA.Error.MinorCode.VOD, TORVATRA.Error.ProcessType.CreatePlaylist);

        public PurchasedPlaylist(string text)
        {
            if (text == null) { throw new Error.ArgumentNullAssert("text", 0, _errorType); }
            // Null and whitespace-only input raise different assertions with the same parameter
            // position.
            if (String.IsNullOrWhiteSpace(text)) { throw new Error.ArgumentEmptyAssert("text", 0, _errorType); }

            this.Item = new ObservableCollection<IPlaylistItem>();
            Add(text);
        }

        /// <summary>
        /// 続きのプレイリストXMLの項目を加えます。項目が無ければリストの終わりです。
        /// </summary>
        public void Add(string text)
        {
            try
            {
                int count = this.Item.Count;
                foreach (XElement n in XElement.Parse(text).Descendants("item"))
                {
                    this.Item.Add(new PurchasedPlaylistItem(this, n));
                }
                // Example: 20 items after the first page give false; a next page with no items
                // leaves the count at 20 and sets true.
                this.IsEndOfList = this.Item.Count == count;
            }
            catch (Error.CommonError)
            {
                // Item errors keep their own codes; only other failures, such as bad XML, become
                // XmlParseError.
                throw;
            }
            catch (Exception e)
            {
                throw new Error.CommonError("XML parse error.", e, _errorType, Error.CommonType.XmlParseError);
            }
        }

        /// <summary>プレイリストの再生コンテンツ一覧</summary>
        public IList<IPlaylistItem> Item { get; private set; }

        /// <summary>プレイリストの終わりまで取得したか</summary>
        public bool IsEndOfList { get; set; }

        /// <summary>プレイリスト名</summary>
        public string Name { get { return "Purchased"; } }
    }
}
