/*
 * Sets up a web API call for one purchased playlist item, always over HTTP. The action name comes
 * from the InitParams instance and the parameters come from the item. Both are read each time
 * execute asks for them, so they reflect values current at that call rather than at construction.
 * Handling the response is left to a subclass.
 */
using TORVATRA.Error;
using TORVATRA.Log;
using TORVATRA.Player.Data.WWW;
using TORVATRA.Player.Settings;
using System;
using System.Collections.Generic;

namespace TORVATRA.Player.Model.WebAPI
{
    /// <summary>
    /// 購入動画再生情報取得モデルの基底モデル
    /// </summary>
    public abstract class GetPurchasedPlayInfoModelBase : AbstractWebAPIModel
    {
        /// <summary>
        /// ロガー
        /// </summary>
        private static Logger log = new Logger(typeof(GetPurchasedPlayInfoModelBase));
        /// <summary>
        /// エラー時に付与する情報
        /// </summary>
        private static ErrorCodesAndType _errorType =
            new ErrorCodesAndType(MajorCode.ModelError, MinorCode.ModelOpeFailed, ProcessType.GetPurchasedPlayInfoModelBaseInit);
        /// <summary>
        /// 購入済みプレイリストの要素
        /// </summary>
        private PurchasedPlaylistItem _item;

        /// <summary>
        /// コンストラクタ
        /// </summary>
        /// <param name="settings"></param>
        /// <param name="item"></param>
        public GetPurchasedPlayInfoModelBase(IWebServerSettings settings, PurchasedPlaylistItem item)
            : base(settings)
        {
            // A null item is refused here because Parameters calls into it on every execute.
            if (item == null)
                throw new ArgumentNullAssert("item", 0, _errorType);

            _item = item;
        }
        /// <summary>
        /// アクション名
        /// </summary>
        protected override String ActionName
        {
            get
            {
                // Read on every execute, so a change to the InitParams action between calls
                // changes the request.
                return InitParams.getInstance().Action;
            }
        }
        /// <summary>
        /// パラメタ
        /// </summary>
        protected override IDictionary<String, String> Parameters
        {
            get
            {
                return _item.getPurchasedPlayInfoRequestParameter();
            }
        }
        /// <summary>
        /// SSLかどうか
        /// </summary>
        protected override bool IsSSL
        {
            get
            {
                // Because this is false, execute always picks the HTTP URI, whatever the
                // development setting.
                return false;
            }
        }

        public override String WebAPIName
        {
            get
            {
                return "購入動画再生情報取得";
            }
        }
    }

}
