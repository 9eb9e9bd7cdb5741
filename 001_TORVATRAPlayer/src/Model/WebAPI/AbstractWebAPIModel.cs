/*
 * Base for a single Web API call. A subclass supplies the action name, request parameters, SSL
 * preference and response handling. execute() builds the request URI, adds the action either as a
 * path segment or as an "action" parameter according to the settings, and posts it. Responses come
 * back through SuccsessImpl and FailedImpl. These screen out blank bodies and XML ERROR documents,
 * send them to the virtual Failed, and pass only other bodies to the subclass's Succsess.
 */
using System;
using System.Collections.Generic;
using System.Xml.Linq;

using TORVATRA.Util;
using TORVATRA.Log;
using TORVATRA.Error;
using TORVATRA.Player.Settings;

namespace TORVATRA.Player.Model.WebAPI
{
    /// <summary>
    /// WebAPIを取得するための抽象クラスです。
    /// </summary>
    public abstract class AbstractWebAPIModel
    {
        /// <summary>
        /// 設定情報
        /// </summary>
        private IWebServerSettings settings;

        /// <summary>
        /// 設定情報を取得して、各クラスを生成します。
        /// </summary>
        /// <param name="settings">設定情報</param>
        public AbstractWebAPIModel(IWebServerSettings settings)
        {
            // settings is required because every execute() call reads the host URIs and the action
            // mode from it.
            if (settings == null)
            {
                throw new ArgumentNullAssert("settings", 0, _errorType);
            }
            this.settings = settings;
        }

        /// <summary>
        /// WebAPIのアクション名を取得します。
        /// </summary>
        protected abstract string ActionName
        {
            get;
        }

        /// <summary>
        /// リクエスト送信先のURLのパラメータリストを取得
        /// </summary>
        protected abstract IDictionary<string, string> Parameters
        {
            get;
        }

        /// <summary>
        /// SSLの使用有無を取得
        /// </summary>
        protected abstract bool IsSSL
        {
            get;
        }

        /// <summary>
        /// Webサーバに対するリクエストを生成して送信し、
        /// 送信結果に対するコールバックを登録します。
        /// </summary>
        public void execute()
        {
            // URLの生成
            Uri uri = (this.IsSSL && (!settings.IsDevelopment)) ? settings.WebAPIHTTPSUri : settings.WebAPIHTTPUri;
            // The HTTPS URI was chosen only when IsSSL is true and IsDevelopment is false. isParam
            // decides whether the action travels as a parameter or as a path segment.
            bool isParam = (settings.ActionSettingType == ActionSettingType.PARAM);

            IDictionary<string, string> dictionaryParams = this.Parameters;
            if (dictionaryParams != null)
            {
                // The subclass's dictionary is copied, so adding the action key never changes the
                // object that Parameters returns. A null dictionary stays null unless PARAM mode
                // needs one.
                dictionaryParams = new Dictionary<string, string>(dictionaryParams);
            }

            // paramの場合はパラメータに載せる。
            if (isParam)
            {
                if (dictionaryParams == null)
                {
                    dictionaryParams = new Dictionary<string, string>();
                }
                else
                {
                    // Any "action" entry from the subclass is removed first. This keeps Add from
                    // throwing on a duplicate key and makes the ActionName value win.
                    dictionaryParams.Remove("action");
                }
                dictionaryParams.Add("action", this.ActionName);
            }
            else
            {
                uri = new Uri(uri, this.ActionName + '/');
            }

            // HTTPリクエストを送信
            HttpRequestUtil.request(uri, this.SuccsessImpl, this.FailedImpl, dictionaryParams, "POST");
        }

        /// <summary>
        /// 失敗時のレスポンス処理を移譲します。<br/>
        /// 既知のエラーはここにきます。<br/>
        /// </summary>
        /// <param name="response">サーバから受け取った応答結果である文字列</param>
        /// <param name="errorCode">エラーＵＲＩから取得したエラーコード</param>
        protected virtual void Failed(string response, int errorCode = -1)
        {
            // 処理は各クラスで実装してください
        }

        /// <summary>
        /// 成功時のレスポンス処理を移譲します。<br/>
        /// パースエラー、文字列空もくるかもしれません
        /// </summary>
        /// <param name="response">サーバから受け取った文字列</param>
        protected abstract void Succsess(string response);

        /// <summary>
        /// 成功時のレスポンス処理を実装します。
        /// 文字列が空であればFailedを呼び、
        /// そうでなければServerからのレスポンスが正常であるかを簡易的に確認します。
        /// 正常でなければFailedを正常であればSuccsessを呼びます。
        /// </summary>
        /// <param name="response">Serverからのレスポンス</param>
        protected void SuccsessImpl(string response)
        {
            // A blank success body is treated as a failure with the default error code -1.
            if (string.IsNullOrWhiteSpace(response))
            {
                log.Error(this.WebAPIName + "失敗(Successレスポンス空)");
                this.Failed("");
                return;
            }

            // エラーコードの確認
            try
            {
                XElement xml = XElement.Parse(response);
                // Only a body that parses as XML with a root element named ERROR counts as an
                // error. Its "code" value is read through getIntValue. If that read fails, the
                // code stays -1 and the raw body is logged.
                if (xml.Name == "ERROR")
                {
                    int code = -1;
                    try
                    {
                        code = xml.getIntValue("code");
                        log.Error(this.WebAPIName + "エラー WebAPI rcd=" + code);
                    }
                    catch (Exception e)
                    {
                        log.Error(e.Message);
                        log.Error(this.WebAPIName + "エラー response=" + response);
                    }
                    this.Failed(response, code);
                    return;
                }
            }
            catch (Exception)
            {
            }

            // Success レスポンスの処理
            try
            {
                // A body that is not XML falls through the empty catch above to this point, so
                // Succsess must cope with arbitrary text. Exceptions it throws are logged and not
                // passed on to the caller.
                this.Succsess(response);
            }
            catch (Exception e)
            {
                log.Error(this.WebAPIName + "レスポンス処理エラー", e);
            }
        }

        /// <summary>
        /// 失敗時のレスポンス処理を実装します。
        /// 文字列が空であれば空のログを出して空の文字列でFailedを呼び
        /// そうでなければレスポンスの文字列をログに出してFailedを呼びます。
        /// </summary>
        /// <param name="response">Serverからのレスポンス</param>
        protected void FailedImpl(string response)
        {
            // A blank failure response is logged and reported as a failure with no error code.
            if (string.IsNullOrWhiteSpace(response))
            {
                log.Error(this.WebAPIName + "失敗(Failed レスポンス空)");
                this.Failed("");
                return;
            }
            // A non-blank failure body is logged in full and passed on with the default code -1.
            log.Error(this.WebAPIName + "失敗 response=" + response);
            this.Failed(response);
        }

        /// <summary>WebAPI名</summary>
        public abstract string WebAPIName { get; }

        /// <summary>ログ</summary>
        private static Logger log = new Logger(typeof(AbstractWebAPIModel));

        // <summary>エラーコードプロセスタイプ</summary>
        private static ErrorCodesAndType _errorType = new ErrorCodesAndType(MajorCode.WWW, MinorCode.Initialize, ProcessType.WEBAPI_ABSTR);
    }
}
