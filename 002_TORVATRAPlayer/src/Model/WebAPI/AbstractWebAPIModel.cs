/*
 * Base for calls to a web API. A subclass supplies the action name, the parameters, whether to use
 * SSL, a display name and the handling of a good response. execute builds the request and sends it
 * by POST through HttpRequestUtil. The constructor's settings choose the base URI and whether the
 * action goes into the parameters or into the URI path. The reply reaches SuccsessImpl or
 * FailedImpl, which sort out blank and error responses, log them, and route them to the
 * overridable Failed or, for a normal reply, to the subclass's Succsess.
 */
using TORVATRA.Error;
using TORVATRA.Log;
using TORVATRA.Player.Settings;
using TORVATRA.Util;
using System;
using System.Collections.Generic;
using System.Xml.Linq;

namespace TORVATRA.Player.Model.WebAPI
{
    /// <summary>
    /// WebAPIモデルの基底クラス
    /// </summary>
    public abstract class AbstractWebAPIModel
    {
        private IWebServerSettings settings;


        /// <summary>
        /// アクション名
        /// </summary>
        protected abstract String ActionName { get; }

        /// <summary>
        /// パラメタ
        /// </summary>
        protected abstract IDictionary<String, String> Parameters { get; }

        /// <summary>
        /// SSLかどうか
        /// </summary>
        protected abstract Boolean IsSSL { get; }

        /// <summary>
        /// WebAPIから正常な応答を受け取ったときの処理
        /// </summary>
        /// <param name="response"></param>
        protected abstract void Succsess(String response);

        /// <summary>
        /// このWebAPIモデルの名前
        /// </summary>
        public abstract String WebAPIName { get; }

        /// <summary>
        /// ロガー
        /// </summary>
        private static Logger log = new Logger(typeof(AbstractWebAPIModel));
        /// <summary>
        /// エラー時に付与する情報
        /// </summary>
        private static ErrorCodesAndType _errorType =
            new ErrorCodesAndType(MajorCode.ModelError, MinorCode.ModelPreconditionNotSatisfied, ProcessType.AbstractWebAPIModelExecute);

        /// <summary>
        /// コンストラクタ
        /// </summary>
        /// <param name="settings">WebServerの設定</param>
        public AbstractWebAPIModel(IWebServerSettings settings)
        {
            if (settings == null) throw new ArgumentNullAssert("settings", 0, _errorType);

            this.settings = settings;
        }


        /// <summary>
        /// WebAPIにアクセスする
        /// </summary>
        public void execute()
        {

            // HTTPS is used only when the subclass asks for SSL and the settings are not in
            // development mode. In development every call goes over HTTP.
            Uri uri = (IsSSL && !settings.IsDevelopment) ? settings.WebAPIHTTPSUri : settings.WebAPIHTTPUri; // SSLならSettingのうちのSSLを選択する
            IDictionary<string, string> parameters = Parameters; // 自分(の子クラス)が定義した現時点でのパラメータをディクショナリにコピーする
            // The copy keeps the "action" entry added below out of the subclass's own dictionary.
            // Without it, a subclass that returns the same dictionary each time would get "action"
            // on the first call, and the next Add would throw for a duplicate key.
            if (parameters != null) parameters = new Dictionary<string, string>(parameters);

            if (settings.ActionSettingType == ActionSettingType.PARAM)
            {//ユニクエリ型
                if (parameters == null) parameters = new Dictionary<string, string>();//自分でパラメもっていなかったら作る
                // If the subclass already put an "action" key in its parameters, Add throws
                // ArgumentException here.
                parameters.Add("action", ActionName);//actionはパラメータとして突っ込む
            }
            else
            {
                // Follows System.Uri relative rules. A base path of "/api/" with action "dl" gives
                // "/api/dl/". A base path of "/api" has its last segment replaced, giving "/dl/".
                uri = new Uri(uri, ActionName + '/');//アクションはurlのパスに含まれる
            }


            // parameters can still be null here if the subclass returned null and the action went
            // into the path.
            HttpRequestUtil.request(uri, SuccsessImpl, FailedImpl, parameters, "POST");
        }


        /// <summary>
        /// WebAPIの失敗処理(オーバーライド用)
        /// </summary>
        /// <param name="response">WebAPIのレスポンス</param>
        /// <param name="errorCode">エラーコード</param>
        protected virtual void Failed(String response, int errorCode = -1)
        {
        }
        /// <summary>
        /// WebAPIの成功処理
        /// </summary>
        /// <param name="response">WebAPIのレスポンス</param>
        protected void SuccsessImpl(String response)
        {
            //レスポンスが空なら失敗扱い
            if (string.IsNullOrWhiteSpace(response))
            {
                // A blank reply on the success path is treated as a failure with error code -1.
                log.Error(WebAPIName + "失敗(Successレスポンス空)");
                Failed("", -1);
                return;
            }
            // Any reply containing the literal "<ERROR>" is treated as an API error, even though
            // it arrived on the success path.
            if (response.IndexOf("<ERROR>") != -1)
            {
                // Stays -1 if the reply is not well-formed XML or the code cannot be read, because
                // that exception is caught and only logged. Failed is called either way.
                int errorCode = -1;
                try
                {
                    XElement errorString = XElement.Parse(response);
                    errorCode = XMLUtil.getIntValue(errorString, "code", true);
                    log.Error(WebAPIName + "エラー WebAPI rcd=" + errorCode);
                }
                catch (Exception ex)
                {
                    log.Error(ex.Message);
                    log.Error(WebAPIName + "エラー response=" + response);
                }
                Failed(response, errorCode);
                return;
            }
            try
            {
                // Exceptions thrown by the subclass while handling the reply are logged and
                // swallowed. Failed is not called for them.
                Succsess(response);
            }
            catch (Exception ex)
            {
                log.Error(WebAPIName + "レスポンス処理エラー", ex);
            }
        }
        /// <summary>
        /// WebAPIの失敗処理
        /// </summary>
        /// <param name="response">WebAPIのレスポンス</param>
        protected void FailedImpl(String response)
        {
            if (string.IsNullOrWhiteSpace(response))
            {
                log.Error(WebAPIName + "失敗(Failed レスポンス空)");
                Failed("", -1);
                return;
            }
            log.Error(WebAPIName + "失敗 response=" + response);
            // errorCode falls back to its default of -1, as for a blank reply, but the response
            // text is passed along.
            Failed(response);
        }
    }
}
