/*
 * Fixes the action name "nextlist" and plain HTTP for a call that fetches a playlist. Parameters
 * and Succsess are still abstract, so a subclass must supply the parameters and the response
 * handling.
 */
using TORVATRA.Log;
using TORVATRA.Player.Settings;
using System;

namespace TORVATRA.Player.Model.WebAPI
{
    /// <summary>
    /// プレイリストを取得するモデルの基底クラス
    /// </summary>
    public abstract class GetPurchasedPlaylistModelBase : AbstractWebAPIModel
    {
        /// <summary>
        /// ロガー
        /// </summary>
        private static Logger log = new Logger(typeof(GetPurchasedPlaylistModelBase));
        /// <summary>
        /// コンストラクタ
        /// </summary>
        /// <param name="settings">WebServerの設定</param>
        public GetPurchasedPlaylistModelBase(IWebServerSettings settings)
            : base(settings)
        {

        }

        /// <summary>
        /// アクション名
        /// </summary>
        protected override String ActionName
        {
            get
            {
                // With path-style settings the request goes to "nextlist/" under the base URI.
                // With parameter style it is sent as action=nextlist.
                return "nextlist";
            }
        }
        /// <summary>
        /// SSLかどうか
        /// </summary>
        protected override bool IsSSL
        {
            get
            {
                // Because this is false, execute uses the HTTP URI in every environment.
                return false;
            }
        }

        public override String WebAPIName
        {
            get
            {
                return "プレイリスト取得";
            }
        }

    }
}
