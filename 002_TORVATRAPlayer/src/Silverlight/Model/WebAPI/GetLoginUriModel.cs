/*
 * Asks the "initdlparam" action for the download initialization parameters of one ASF content,
 * identified by the stream's CID, and uses the reply to open the login window. The reply is parsed
 * into a WebInitParam tied to the same ASF stream. Its license URI is stored on the main view
 * model's license process settings before the login window is shown with the parsed parameters.
 * Parse errors and request failures are shown as error messages through the local main view model.
 */
using System;
using System.Collections.Generic;
using TORVATRA.Error;
using TORVATRA.Log;
using TORVATRA.Player.AdvancedSystemFormat;
using TORVATRA.Player.Model.WebAPI;
using TORVATRA.Player.Data.WWW;
using TORVATRA.Player.Silverlight.ViewModel;
using System.Windows.Browser;
using TORVATRA.Player.Silverlight.Settings;
using TORVATRA.Player.Data;

namespace TORVATRA.Player.Silverlight.Model.WebAPI
{
    /// <summary>
    /// Web API のModel（Web API "GetLoginUri"用）
    /// </summary>
    public class GetLoginUriModel : AbstractWebAPIModel
    {
        // ログ出力用
        private static Logger log = new Logger(typeof(GetLoginUriModel));
        // ライセンス取得エラー時コード・区分
        private static ErrorCodesAndType _errorType =
            new ErrorCodesAndType(MajorCode.ProgramError, MinorCode.ID17, ProcessType.GetLoginUriModel);

        #region variable

        /// <summary>ログインURL取得API用パラメーター</summary>
        private IDictionary<string, string> _parameters;
        /// <summary>MainView用ViewModel</summary>
        private MainLocalViewModel _mainViewModel;

        /// <summary>LOD用：ASFFileオブジェクトへの参照</summary>
        private ASFFileStream _asfObject;
        
        #endregion

        #region public

        /// <summary>コンストラクタ</summary>
        /// <param name="mainViewModel">MainView用ViewModel</param>
        /// <param name="asfObject">ASFFileオブジェクトへの参照</param>
        public GetLoginUriModel(MainLocalViewModel mainViewModel, ASFFileStream asfObject)
            : base(mainViewModel == null ? null : mainViewModel.WebServerSettings)
        {
            // Both arguments are required; the numbers 0 and 1 given to ArgumentNullAssert
            // identify which argument was missing.
            if (mainViewModel == null)
            {
                throw new ArgumentNullAssert("mainViewModel", 0, _errorType);
            }
            if (asfObject == null)
            {
                throw new ArgumentNullAssert("asfObject", 1, _errorType);
            }
            this._mainViewModel = mainViewModel;
            this._asfObject = asfObject;
            this._parameters = new Dictionary<string, string>();
            // The request carries only the content ID of the ASF stream.
            this._parameters.Add("content_id", this._asfObject.CID);
        }
        #endregion

        #region override
        /// <summary>WEB APIの呼出し先を取得。(リプレース予定)</summary>
        protected override string ActionName
        {
            get { return "initdlparam"; }
        }

        /// <summary>WEB APIのParameterを取得。</summary>
        protected override System.Collections.Generic.IDictionary<string, string> Parameters
        {
            get { return this._parameters; }
        }

        /// <summary>
        /// SSL化するかを取得する。（継承先フォルダで、環境判定し、判定結果を返す）
        /// </summary>
        protected override bool IsSSL
        {
            get
            {
                // ログイン出力のためSSL化しない
                return false;
            }
        }

        /// <summary>
        /// Serviceからのコールバック　Success の処理
        /// </summary>
        /// <param name="response"></param>
        protected override void Succsess(String response)
        {
            try
            {
                // If WebInitParam fails to parse, the license URI is not set and the login window
                // does not open.
                WebInitParam param = new WebInitParam(response, this._asfObject);
                // The URI is stored before ShowLoginWindow runs, so it is already in place when
                // login starts.
                this._mainViewModel.LicenseProcessSettings.LicenseUri = param.LicenseUri;
                this._mainViewModel.ShowLoginWindow(param, null);
            }
            catch (CommonError commonErr)
            {
                // A CommonError is shown unchanged. Any other exception is wrapped below and
                // tagged WebInitParameterError.
                log.Error(WebAPIName + "解析失敗", commonErr);
                log.Error(response);
                this._mainViewModel.ShowErrorMessage(this._mainViewModel.MessageResource.Err_PlayerContenerIF_DL_ResultPostDL_License_Communication_Error, true, commonErr);
            }
            catch (Exception expA)
            {
                log.Error(WebAPIName + "解析失敗", expA);
                log.Error(response);
                this._mainViewModel.ShowErrorMessage(this._mainViewModel.MessageResource.Err_PlayerContenerIF_DL_ResultPostDL_License_Communication_Error, true, new CommonError("Success Method Exception.", expA, _errorType, CommonType.WebInitParameterError, response, expA.Message));
            }
        }

        /// <summary>
        /// Serviceからのコールバック　失敗の共通処理
        /// </summary>
        /// <param name="response"></param>
        /// <param name="errorCode"></param>
        protected override void Failed(String response, int errorCode)
        {
            // The base handler always receives -1; the real code only chooses the message below.
            base.Failed(response, -1);
            // -1 shows the communication error tagged WebAPINetworkError. Other codes are shown
            // after the error-code text and recorded as 1000 plus the code.
            if (errorCode == -1)
            {
                this._mainViewModel.ShowErrorMessage(this._mainViewModel.MessageResource.Err_PlayerContenerIF_DL_ResultPostDL_License_Communication_Error, true, new CommonError("Network Error.", _errorType, CommonType.WebAPINetworkError, response));
            }
            else
            {
                this._mainViewModel.ShowErrorMessage(this._mainViewModel.MessageResource.ERR_LoginWindow_ErrorCode + errorCode, true, new CommonError("WebAPI Error.", _errorType, 1000 + errorCode));
            }
        }
        /// <summary>
        /// Used as the prefix of parse-failure log messages.
        /// </summary>
        public override string WebAPIName
        {
            get { return "WebログインURI取得"; }
        }
        #endregion
    }
}
