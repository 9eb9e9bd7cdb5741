/*
 * Fixes the playlist Web API request to the "nextlist" action over plain HTTP. Parameters and
 * Succsess are left abstract for subclasses.
 */
using TORVATRA.Util;
using TORVATRA.Log;

using TORVATRA.Player.Settings;


namespace TORVATRA.Player.Model.WebAPI
{
    /// <summary>
    /// PlaylistAPIの実装です。
    /// </summary>
    public abstract class GetPurchasedPlaylistModelBase : AbstractWebAPIModel
    {
        /// <summary>
        /// コンストラクタ
        /// </summary>
        /// <param name="settings">WebAPIの通信に使用する情報</param>
        public GetPurchasedPlaylistModelBase(IWebServerSettings settings)
            : base(settings)
        {
        }

        /// <summary>
        /// 利用するWebAPIのアクション名を取得します。
        /// </summary>
        protected override string ActionName
        {
            // In URL mode this becomes the path segment nextlist/; in PARAM mode it is sent as
            // action=nextlist.
            get { return "nextlist"; }
        }

        /// <summary>
        /// SSLの使用有無を取得
        /// </summary>
        protected override bool IsSSL
        {
            // Because IsSSL is false, execute() never uses the HTTPS URI.
            get { return false; }
        }

        /// <summary> WebAPI名 </summary>
        public override string WebAPIName {
            get{ return "プレイリスト取得"; }
        }


        /// <summary>ログ </summary>
        private static Logger log = new Logger(typeof(GetPurchasedPlaylistModelBase));

    }
}
