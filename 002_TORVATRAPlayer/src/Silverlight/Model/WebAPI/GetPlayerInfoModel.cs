/*
 * Sends the player version, the runtime version, an OS X flag and a numeric service type to the
 * "info" action, then parses the reply into a LocalPlayerInfo of notices and update information.
 * When the reply has content, it is set on the main view model. If an update is required, the raw
 * reply is also saved in EvteNorSettings and the information window is shown; otherwise the saved
 * value is cleared. Failures here are only logged: parse errors show no message, and Failed only
 * calls the base handler.
 */
using System;
using System.Collections.Generic;
using TORVATRA.Environment;
using TORVATRA.Error;
using TORVATRA.Log;
using TORVATRA.Player.Data.Local;
using TORVATRA.Player.Model.WebAPI;
using TORVATRA.Player.Silverlight.Settings;
using TORVATRA.Player.Silverlight.ViewModel;

namespace TORVATRA.Player.Silverlight.Model.WebAPI
{
    /// <summary>
    /// Web API のModel（Web API "Get Player Info"用）
    /// </summary>
    public class GetPlayerInfoModel : AbstractWebAPIModel
    {   
        // ログ出力用
        private static Logger log = new Logger(typeof(GetPlayerInfoModel));
        // ライセンス取得エラー時コード・区分
        private static ErrorCodesAndType _errorType =
            new ErrorCodesAndType(MajorCode.ProgramError, MinorCode.PlayerContenerIF, ProcessType.GetLODLiveStageInfo);

        #region variable

        /// <summary>購入情報取得API用パラメーター</summary>
        private IDictionary<string, string> _parameter;
        /// <summary>MainView用ViewModel</summary>
        private MainViewModel _mainViewModel;

        #endregion

        #region public

        /// <summary>コンストラクタ</summary>
        /// <param name="viewModel">MainView用ViewModel</param>
        public GetPlayerInfoModel(MainViewModel viewModel)
            : base(viewModel == null ? null : viewModel.WebServerSettings)
        {
            if (viewModel == null)
            {
                throw new ArgumentNullAssert("viewModel", 0, _errorType);
            }
            this._mainViewModel = viewModel;

            // The parameters are fixed at construction. "ss_ver" is the runtime version from
            // System.Environment.Version, not the application version.
            this._parameter = new Dictionary<string, string>();
            this._parameter.Add("player_ver", ServiceCode.Instance.ApplicationVersion);
            this._parameter.Add("ss_ver", System.Environment.Version.ToString());
            // Sends "1" only when OSVersion reports OSX, otherwise "0".
            this._parameter.Add("is_mac", OSVersion.Instance.OSValue == OSVersion.Type.OSX? "1":"0");
            string type = "";
            // Maps each listed service type to its code; for example LOD sends "11" and Normal
            // sends "50". A service type not listed here leaves type as the empty string, which is
            // still sent.
            switch (ServiceCode.Instance.ServiceTypeValue)
            {
                case ServiceCode.ServiceType.Free:
                    type = "0";
                    break;
                case ServiceCode.ServiceType.FreeFC:
                    type = "1";
                    break;
                case ServiceCode.ServiceType.LOD:
                    type = "11";
                    break;
                case ServiceCode.ServiceType.DMMBBTV:
                    type = "12";
                    break;
                case ServiceCode.ServiceType.WANIBOX:
                    type = "30";
                    break;
                case ServiceCode.ServiceType.TORVATRALive:
                    type = "90";
                    break;
                case ServiceCode.ServiceType.Normal:
                    type = "50";
                    break;
            }
            this._parameter.Add("type", type);
        }
        #endregion

        #region override

        /// <summary>WEB APIの呼出し先を取得。(リプレース予定)</summary>
        protected override string ActionName
        {
            get { return "info"; }
        }

        /// <summary>WEB APIのParameterを取得。</summary>
        protected override System.Collections.Generic.IDictionary<string, string> Parameters
        {
            get { return this._parameter; }
        }

        /// <summary>
        /// SSL化するかを取得する。（継承先フォルダで、環境判定し、判定結果を返す）
        /// </summary>
        protected override bool IsSSL
        {
            get
            {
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
                LocalPlayerInfo xInfo = new LocalPlayerInfo(response);
                // A reply with no contents counts as nothing to show, and any saved info is
                // cleared.
                if (xInfo.Contents.Count > 0)
                {
                    // The view model is updated before the update check, so it holds the new info
                    // whether or not an update is required.
                    this._mainViewModel.LocalPlayerInfo = xInfo;
                    if (xInfo.updateMust)
                    {
                        // The raw response, not the parsed object, is saved, and only when an
                        // update is mandatory.
                        EvteNorSettings.getInstance().LocalPlayerInfo = response;
                        this._mainViewModel.ShowInformationWindow(xInfo);
                    }
                    else
                    {
                        // Clears any previously saved reply once an update is no longer required.
                        EvteNorSettings.getInstance().LocalPlayerInfo = null;
                    }
                }
                else
                {
                    EvteNorSettings.getInstance().LocalPlayerInfo = null;
                }
            }
            catch (CommonError commonErr)
            {
                // If parsing fails, the error is logged with the response but not shown to the
                // user, and the view model keeps its previous LocalPlayerInfo.
                log.Error(WebAPIName + "解析失敗", commonErr);
                log.Error(response);
            }
            catch (Exception exp)
            {
                log.Error("購入動画再生情報解析失敗", exp);
                log.Error(response);
            }
        }

        /// <summary>
        /// Serviceからのコールバック　失敗の共通処理
        /// </summary>
        /// <param name="response"></param>
        /// <param name="errorCode"></param>
        protected override void Failed(String response, int errorCode)
        {
            // Failures go only to the base handler with -1. No message is shown and the real code
            // is dropped.
            base.Failed(response, -1);
        }
        /// <summary>
        /// Used as the prefix of parse-failure log messages.
        /// </summary>
        public override string WebAPIName
        {
            get { return "お知らせ・アップデート情報取得"; }
        }
        #endregion
    }
}
