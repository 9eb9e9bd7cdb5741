/*
 * Sets up the Web API request that fetches play information for one purchased item. The action
 * name comes from the InitParams singleton's Action, and the parameters come from the item each
 * time execute() runs. Requests always go to the HTTP URI; subclasses supply Succsess.
 */
using System;
using System.Collections.Generic;

using TORVATRA.Util;
using TORVATRA.Player.Settings;
using TORVATRA.Error;
using TORVATRA.Log;
using TORVATRA.Player.Data.WWW;

namespace TORVATRA.Player.Model.WebAPI
{
    /// <summary>
    /// Playerで利用するWebAPIの内購入動画を再生するための再生情報を取得するAPIを実装した基底クラスです。
    /// </summary>
    public abstract class GetPurchasedPlayInfoModelBase : AbstractWebAPIModel
    {
        /// <summary>
        /// 対象とする購入動画情報
        /// </summary>
        private PurchasedPlaylistItem _item;

        /// <summary>
        /// コンストラクタ
        /// </summary>
        /// <param name="settings">Webサーバとの通信設定情報</param>
        /// <param name="item">対象とする購入動画情報</param>
        public GetPurchasedPlayInfoModelBase(IWebServerSettings settings, PurchasedPlaylistItem item)
            : base(settings)
        {
            // The item is required because every read of Parameters is handed to it.
            if (item == null)
            {
                throw new ArgumentNullAssert("item", 0, _errorType);
            }

            this._item = item;
        }

        /// <summary>
        /// 利用するWebAPIのアクション名を取得します。
        /// </summary>
        protected override string ActionName
        {
            // InitParams must already exist here. getInstance() with no argument returns the
            // stored instance, which is null before the first creation.
            get { return InitParams.getInstance().Action; }
        }

        /// <summary>
        /// リクエスト送信先のURLのパラメータリストを取得
        /// </summary>
        protected override IDictionary<string, string> Parameters
        {
            get { return this._item.getPurchasedPlayInfoRequestParameter(); }
        }

        /// <summary>
        /// SSLの使用有無を取得
        /// </summary>
        protected override bool IsSSL
        {
            // A value of false means execute() always selects the HTTP URI, whatever the
            // development setting.
            get { return false; }
        }

        /// <summary> WebAPI名 </summary>
        public override string WebAPIName
        {
            get { return "購入動画再生情報取得"; }
        }

        /// <summary>ログ</summary>
        private static readonly Logger log = new Logger(typeof(GetPurchasedPlayInfoModelBase));

        // <summary>エラーコードプロセスタイプ</summary>
        private static readonly ErrorCodesAndType _errorType = new ErrorCodesAndType(MajorCode.WWW, MinorCode.Settings, ProcessType.WEBAPI_PLAY);
    }
}
