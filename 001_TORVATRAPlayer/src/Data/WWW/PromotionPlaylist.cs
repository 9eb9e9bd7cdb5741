/*
 * Playlist for promotion videos that holds at most one SamplePlaylistItem. The parameterless
 * constructor starts empty, and the text constructor adds one item built from the given XML text.
 * SetItem replaces whatever is there with an item built from a URI string and bitrate, and returns
 * it.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using TORVATRA.Log;

namespace TORVATRA.Player.Data.WWW
{
    /// <summary>
    /// プロモーション動画プレイリスト
    /// </summary>
    public class PromotionPlaylist : IPlaylist
    {
        private static Logger log = new Logger(typeof(PromotionPlaylist));
        private static TORVATRA.Error.ErrorCodesAndType _errorType = new TORVATRA.Error.ErrorCodesAndType(TORVATRA.Error.MajorCode.WWW, TORVATRA.Error.MinorCode.Promotion, TORVATRA.Error.ProcessType.CreatePlaylist);

        /// <summary>
        /// コンストラクタ
        /// </summary>
        public PromotionPlaylist() {
            // The list starts empty here, and SetItem fills it later.
            this.Item = new ObservableCollection<IPlaylistItem>();
        }

        /// <summary>
        /// XML文字列パース。
        /// </summary>
        /// <param name="text">XML文字列</param>
        /// <exception cref="TORVATRA.Error.ArgumentNullAssert">
        /// 引数がNULLです。
        /// </exception>
        /// <exception cref="TORVATRA.Error.ArgumentEmptyAssert">
        /// 引数が空文字です。
        /// </exception>
        public PromotionPlaylist(string text)
        {
            if (text == null) { throw new Error.ArgumentNullAssert("text", 0, _errorType); }
            if (String.IsNullOrWhiteSpace(text)) { throw new Error.ArgumentEmptyAssert("text", 0, _errorType); }

            this.Item = new ObservableCollection<IPlaylistItem>();

            log.Debug("サンプルプレイリストXML追加開始");

            // The whole text is handed to SamplePlaylistItem, which does the parsing; this class
            // reads none of it.
            this.Item.Add(new SamplePlaylistItem(this, text));

            log.Debug("サンプルプレイリストXML追加終了");

        }

        /// <summary>
        /// URI（文字列）から、再生情報を作り登録する。
        /// </summary>
        /// <param name="uriText">URI文字列</param>
        public SamplePlaylistItem SetItem(string uriText, int bitrate = 0)
        {
            if (uriText == null) { throw new Error.ArgumentNullAssert("uriText", 0, _errorType); }
            if (String.IsNullOrWhiteSpace(uriText)) { throw new Error.ArgumentEmptyAssert("uriText", 0, _errorType); }

            // Clearing first means Item holds only the new item after each call; if building it
            // throws, the list stays empty.
            this.Item.Clear();

            log.Debug("プロモーションプレイリスト直接追加開始");

            // bitrate defaults to 0 when omitted and is passed through unchanged.
            SamplePlaylistItem item = new SamplePlaylistItem(this, uriText, bitrate);
            this.Item.Add(item);

            log.Debug("プロモーションプレイリスト直接追加終了");

            return item;
        }

        /// <summary>
        /// プレイリストの再生コンテンツ一覧
        /// </summary>
        public IList<IPlaylistItem> Item { get; private set; }

        /// <summary>
        /// プレイリスト名を取得する。
        /// </summary>
        public string Name { get { return "Promotion"; } }
    }
}
