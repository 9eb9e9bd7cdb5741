/*
 * Requests stage information for a LOD live playlist item from the "livelod" action over plain
 * HTTP. Every "content" element of the XML reply becomes a LODLiveStageInfo in the main view
 * model's camera list. The constructor picks the item, falling back to the first-play entry of the
 * init parameters, and builds the request parameters from it with all camera info requested. On
 * success the first camera entry becomes the play info of both the item and the view model. Parse
 * and request failures are shown as error messages.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Xml.Linq;
using TORVATRA.Error;
using TORVATRA.Log;
using TORVATRA.Player.Model.WebAPI;
using TORVATRA.Player.Settings;
using TORVATRA.Player.Silverlight.ViewModel;
using TORVATRA.Player.Data.WWW;
using TORVATRA.Player.Data;
using TORVATRA.Player.Silverlight.Settings;


namespace TORVATRA.Player.Silverlight.Model.WebAPI
{
    /// <summary>
    /// Web API のModel（Web API "Get LOD Live Stage Info"用）
    /// </summary>
    public class GetLODLiveStageInfoModel : AbstractWebAPIModel
    {
        // ログ出力用
        private static Logger log = new Logger(typeof(GetLODLiveStageInfoModel));
        // ライセンス取得エラー時コード・区分
        private static ErrorCodesAndType _errorType =
            new ErrorCodesAndType(MajorCode.ProgramError, MinorCode.PlayerContenerIF, ProcessType.GetLODLiveStageInfo);

        #region variable

        /// <summary>購入情報取得API用パラメーター</summary>
        private IDictionary<string, string> _parameter;
        /// <summary>MainView用ViewModel</summary>
        private MainViewModel _mainViewModel;
        /// <summary>公演情報を取得するプレイリスト項目</summary>
        private LODLivePlaylistItem _item;

        #endregion

        #region public

        /// <summary>コンストラクタ</summary>
        /// <param name="viewModel">MainView用ViewModel</param>
        public GetLODLiveStageInfoModel(MainViewModel viewModel)
            : base(viewModel == null ? null : viewModel.WebServerSettings)
        {
            if (viewModel == null)
            {
                throw new ArgumentNullAssert("viewModel", 0, _errorType);
            }
            this._mainViewModel = viewModel;

            // If the selected item is not a LODLivePlaylistItem, this yields null and triggers the
            // fallback below.
            LODLivePlaylistItem item = viewModel.SelectedPlaylistItem as LODLivePlaylistItem;
            if (item == null)
            {
                InitParams initParams = InitParams.getInstance();
                // Falls back to the playlist entry at the FirstPlay index of the InitParams
                // singleton. If that entry is not a LODLivePlaylistItem either, construction fails
                // with a ParameterException of type TransitionFailureOfType.
                item = initParams.Playlist.Item[initParams.FirstPlay] as LODLivePlaylistItem;
                if (item == null)
                {
                    throw new ParameterException("LODLivePlaylistItem", 1, _errorType, CommonType.TransitionFailureOfType, null);
                }
            }
            this._item = item;
            // The parameters come from the item. Setting "is_all_cam_info" through the indexer
            // adds the key or overwrites an existing value, so the request always asks for all
            // camera info.
            this._parameter = item.getLODLiveStageInfoRequestParameter();
            this._parameter["is_all_cam_info"] = "1";
        }
        #endregion

        #region override

        /// <summary>WEB APIの呼出し先を取得。(リプレース予定)</summary>
        protected override string ActionName
        {
            get {return "livelod";}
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
                // This call always uses plain HTTP, whatever the environment.
                return false;
            }
        }

        /// <summary>
        /// Serviceからのコールバック　Success の処理
        /// </summary>
        /// <param name="response"></param>
        protected override void Succsess(String response)
        {
            LODLiveStageInfo newCam = null;
            try
            {
                // The list is cleared before parsing, so a reply that fails midway leaves only the
                // entries added before the failure.
                this._mainViewModel.CamList.Clear();
                XElement xe = XElement.Parse(response);
                // Descendants matches "content" elements at any depth below the root, in document
                // order, so the list keeps the reply's order.
                var content = from code in xe.Descendants("content")
                              select code;
                foreach (var camInfo in content)
                {
                    newCam = new LODLiveStageInfo(this._item, camInfo);
                    this._mainViewModel.CamList.Add(newCam);
                }
                // The first entry becomes the play info. A reply without "content" elements leaves
                // the list empty, so this indexing throws and the general handler below reports it
                // as a PlayInfoParseError.
                this._item.PlayInfo = this._mainViewModel.CamList[0];
                this._mainViewModel.PlayInfo = this._mainViewModel.CamList[0];
            }
            catch (CommonError commonErr)
            {
                // A CommonError raised while building a LODLiveStageInfo is shown unchanged. Other
                // exceptions are wrapped in a new CommonError by the next clause.
                log.Error(WebAPIName + "解析失敗", commonErr);
                log.Error(response);
                this._mainViewModel.ShowErrorMessage(this._mainViewModel.MessageResource.Err_PlayerContenerIF_DL_ResultPostDL_License_Communication_Error, true, commonErr);
            }
            catch (Exception expA)
            {
                log.Error("購入動画再生情報解析失敗", expA);
                log.Error(response);
                this._mainViewModel.ShowErrorMessage(this._mainViewModel.MessageResource.Err_PlayerContenerIF_DL_ResultPostDL_License_Communication_Error, true, new CommonError("Success Method Exception.", expA, _errorType, CommonType.PlayInfoParseError, response, expA.Message));
            }
        }

        /// <summary>
        /// Serviceからのコールバック　失敗の共通処理
        /// </summary>
        /// <param name="response"></param>
        /// <param name="errorCode"></param>
        protected override void Failed(String response, int errorCode)
        {
            // The base handler always receives -1; the code that actually arrived only selects the
            // message below.
            base.Failed(response, -1);
            // -1 means a network failure. Any other code is shown after the error-code message
            // text and recorded as 1000 plus the code, for example 7 becomes 1007.
            if (errorCode == -1)
            {
                this._mainViewModel.ShowErrorMessage(this._mainViewModel.MessageResource.Err_PlayerContenerIF_DL_ResultPostDL_License_Communication_Error,true, new CommonError("Network Error.", _errorType, CommonType.NetworkError, response));
            }
            else
            {
                this._mainViewModel.ShowErrorMessage(this._mainViewModel.MessageResource.ERR_LoginWindow_ErrorCode + errorCode, true, new CommonError("WebAPI Error.", _errorType, 1000 + errorCode));
            }
        }

        /// <summary>
        /// Used as the prefix of the parse-failure log message.
        /// </summary>
        public override string WebAPIName
        {
            get { return "LOD Live用 公演情報取得"; }
        }
        #endregion
    }
}
