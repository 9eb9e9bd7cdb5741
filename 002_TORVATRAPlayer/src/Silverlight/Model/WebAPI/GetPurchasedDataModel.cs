/*
 * Requests purchase data from the "purchasedata" action for the content described by a
 * WebInitParam, and turns the reply into the license used for playback. The parameters are the
 * content ID of the WebInitParam's ASF stream, plus the shop and description when they contain
 * text. On success, the text of the XML reply and the license URI from the WebInitParam form a new
 * LicenseInfo, which is stored in EvteNorSettings. The main view model then retries setting the
 * play info. XML errors, other parse errors and request failures are each reported with their own
 * error type.
 */
using System;
using System.Collections.Generic;
using System.Xml;
using System.Xml.Linq;
using TORVATRA.Error;
using TORVATRA.Log;
using TORVATRA.Player.Model.WebAPI;
using TORVATRA.Player.Data.WWW;
using TORVATRA.Player.Silverlight.ViewModel;
using TORVATRA.Player.Data;
using TORVATRA.Player.Silverlight.Settings;


namespace TORVATRA.Player.Silverlight.Model.WebAPI
{
    /// <summary>
    /// Web API のModel（Web API "GetPurchasedData"用）
    /// </summary>
    public class GetPurchasedDataModel : AbstractWebAPIModel
    {
        // ログ出力用
        private static Logger log = new Logger(typeof(GetPurchasedDataModel));
        // ライセンス取得エラー時コード・区分
        private static ErrorCodesAndType _errorType =
            new ErrorCodesAndType(MajorCode.ProgramError, MinorCode.ID17, ProcessType.GetPurchasedData);

        #region variable

        /// <summary>購入情報取得API用パラメーター</summary>
        private IDictionary<string, string> _parameters;
        /// <summary>MainView用ViewModel</summary>
        private MainViewModel _mainViewModel;
        /// <summary>インストールパラメーター</summary>
        private WebInitParam _webInitParam;

        #endregion

        #region public

        /// <summary>コンストラクタ</summary>
        /// <param name="mainViewModel">MainView用ViewModel</param>
        /// <param name="webInitParam">インストールパラメーター</param>
        public GetPurchasedDataModel(MainViewModel mainViewModel, WebInitParam webInitParam)
            : base(mainViewModel == null ? null : mainViewModel.WebServerSettings)
        {
            // Both arguments are required; 0 and 1 identify which argument was missing.
            if (mainViewModel == null)
            {
                throw new ArgumentNullAssert("mainViewModel", 0, _errorType);
            }
            if (webInitParam == null)
            {
                throw new ArgumentNullAssert("webInitParam", 1, _errorType);
            }
            this._mainViewModel = mainViewModel;
            this._webInitParam = webInitParam;
            this._parameters = new Dictionary<string, string>();
            this._parameters.Add("content_id", this._webInitParam.ASFObject.CID);
            // Shop and description are optional: null, empty or whitespace-only values are left
            // out of the request rather than sent empty.
            if (!string.IsNullOrWhiteSpace(webInitParam.Shop))
            {
                this._parameters.Add("shop", this._webInitParam.Shop);
            }
            if (!string.IsNullOrWhiteSpace(this._webInitParam.ASFObject.Description))
            {
                this._parameters.Add("description", this._webInitParam.ASFObject.Description);
            }
        }
        #endregion

        #region override

        /// <summary>WEB APIの呼出し先を取得。(リプレース予定)</summary>
        protected override string ActionName
        {
            get { return "purchasedata"; }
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
                XElement xe = XElement.Parse(response);
                // xe.Value is the concatenated text of the root and all its descendants, so a
                // reply of <r>abc</r> yields "abc". That text is paired with the license URI that
                // the WebInitParam obtained earlier.
                EvteNorSettings.getInstance().LicenseInfo = new LicenseInfo(this._webInitParam.LicenseUri, xe.Value);
                // The retry runs only after the license is stored, so it sees the new license.
                this._mainViewModel.RetrySetPlayInfo();
            }
            catch (CommonError commonErr)
            {
                // A CommonError from LicenseInfo is shown unchanged.
                log.Error(WebAPIName + "解析失敗", commonErr);
                log.Error(response);
                this._mainViewModel.ShowErrorMessage(this._mainViewModel.MessageResource.Err_PlayerContenerIF_DL_ResultPostDL_License_Communication_Error, true, commonErr);
            }
            catch (XmlException expA)
            {
                // Malformed XML from XElement.Parse lands here and is tagged XMLParseError. This
                // clause must stay ahead of the general Exception clause, which would otherwise
                // catch it.
                log.Error(WebAPIName + "解析失敗", expA);
                log.Error(response);
                this._mainViewModel.ShowErrorMessage(this._mainViewModel.MessageResource.Err_PlayerContenerIF_DL_ResultPostDL_License_Communication_Error, true, new CommonError("Success Method Exception.", expA, _errorType, CommonType.XMLParseError, response, expA.Message));
            }
            catch (Exception expB)
            {
                // Any other exception is tagged WebInitParameterError.
                log.Error(WebAPIName + "解析失敗", expB);
                log.Error(response);
                this._mainViewModel.ShowErrorMessage(this._mainViewModel.MessageResource.Err_PlayerContenerIF_DL_ResultPostDL_License_Communication_Error, true, new CommonError("Success Method Exception.", expB, _errorType, CommonType.WebInitParameterError, response, expB.Message));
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
            // after the error-code text and recorded as 1000 plus the code, for example 2 becomes
            // 1002.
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
            get { return "動画購入情報取得"; }
        }
        #endregion
    }
}
