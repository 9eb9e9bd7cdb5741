/*
 * Sets up the "dl" Web API request that obtains license information. Its parameters are built once
 * in the constructor, from either a license key or the login model's credentials. Subclasses still
 * have to supply IsSSL and Succsess.
 */
using System.Collections.Generic;

using TORVATRA.Util;
using TORVATRA.Log;
using TORVATRA.Error;
using TORVATRA.Player.Model.ControlAPI;
using TORVATRA.Player.Settings;

namespace TORVATRA.Player.Model.WebAPI
{
    /// <summary>
    /// Playerで利用するWebAPIのライセンス情報を取得するAPIを実装した基底クラスです。<br/>
    /// サーバへのリクエストパラメータの設定はすべてこのクラスで行われます。
    /// </summary>
    public abstract class GetLicenseUIDModelBase : AbstractWebAPIModel
    {
        /// <summary>
        /// リクエストパラメータリスト
        /// </summary>
        private IDictionary<string, string> parameters = new Dictionary<string, string>();

        /// <summary>
        /// コンストラクタ
        /// ＷＥＢ初期化情報にライセンスキーを渡している場合にはそれを優先して、
        /// そうでない場合にはログインモデルを利用する
        /// </summary>
        /// <param name="webServerSettings">WebAPIへのリクエスト設定情報</param>
        /// <param name="loginModel">ログイン情報</param>
        /// <param name="licenseKey">ＷＥＢ初期化情報のライセンスキー</param>
        public GetLicenseUIDModelBase(IWebServerSettings webServerSettings, LoginModelBase loginModel, string licenseKey)
            : base(webServerSettings)
        {
            // A non-blank license key takes precedence, and the login data is then ignored.
            // Otherwise id and pass are copied from loginModel as they stand at construction, so
            // later edits to the model are not sent. With a blank key and no login model, the
            // request carries no parameters.
            if (licenseKey != null && (!string.IsNullOrWhiteSpace(licenseKey)))
            {
                this.parameters.Add("license_key", licenseKey);
			}
			else
			{
            if (loginModel != null)
            {
                this.parameters.Add("id", loginModel.ID);
                this.parameters.Add("pass", loginModel.Password);
            }
        }
		}

        /// <summary>
        /// 利用するWebAPIのアクション名を取得します。
        /// </summary>
        protected override string ActionName
        {
            get { return "dl"; }
        }

        /// <summary>
        /// リクエスト送信先のURLのパラメータリストを取得
        /// </summary>
        protected override IDictionary<string, string> Parameters
        {
            // The base class copies this dictionary before adding the action, so the stored
            // parameters stay exactly as built in the constructor.
            get { return this.parameters; }
        }

        /// <summary> WebAPI名 </summary>
        public override string WebAPIName
        {
            get { return "ログイン情報取得"; }
        }

        /// <summary>ログ</summary>
        private static readonly Logger log = new Logger(typeof(GetLicenseUIDModelBase));

        /// <summary> エラーコードプロセスタイプ </summary>
        private static readonly ErrorCodesAndType _errorType = new ErrorCodesAndType(MajorCode.WWW, MinorCode.Initialize, ProcessType.WEBAPI_LICENSE);
    }
}
