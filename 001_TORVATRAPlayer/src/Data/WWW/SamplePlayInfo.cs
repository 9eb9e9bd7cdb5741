/*
 * Holds a sample video's streaming URIs with the first one preselected, and a license server URI
 * left null until set.
 */
using System.Collections.Generic;

namespace TORVATRA.Player.Data.WWW
{
    /// <summary>
    /// サンプル動画の再生情報。最初のURLを選択して始めます。
    /// </summary>
    public class SamplePlayInfo : IPlayInfo
    {
        public SamplePlayInfo(IPlaylistItem parent, IList<IPlayUri> playUris)
        {
            this.Parent = parent;
            this.PlayUris = playUris;
            // playUris must be non-null and non-empty; both SamplePlaylistItem constructors
            // guarantee at least one entry.
            this.SelectPlayUri = playUris[0];
        }

        /// <summary>再生に使用するURI</summary>
        public IPlayUri SelectPlayUri { get; set; }

        /// <summary>再生URIの一覧</summary>
        public IList<IPlayUri> PlayUris { get; private set; }

        /// <summary>ライセンスサーバURI（サンプルのライセンスサーバ取得で設定されます）</summary>
        public System.Uri LisenseServerUri { get; set; }

        /// <summary>親プレイリストアイテム</summary>
        public IPlaylistItem Parent { get; private set; }
    }
}
