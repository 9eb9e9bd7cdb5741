/*
 * Parses the play-info reply for the selected purchased playlist item and stores the result on
 * both that item and the main view model. The base class gets the web server settings and the
 * selected item cast to PurchasedPlaylistItem. This class supplies only the Succsess and Failed
 * callbacks, and both of them report problems through the main view model's error message display.
 */
using System;
using TORVATRA.Error;
using TORVATRA.Log;
using TORVATRA.Player.Data.WWW;
using TORVATRA.Player.Model.WebAPI;
using TORVATRA.Player.Silverlight.ViewModel;

namespace TORVATRA.Player.Silverlight.Model
{
    /// <summary>
    /// Web API のModel（Web API "Get Purchased Play Info"用）
    /// </summary>
    public class GetPurchasedPlayInfoModel : GetPurchasedPlayInfoModelBase
    {
        // ログ出力用
        private static Logger log = new Logger(typeof(GetPurchasedPlayInfoModel));
        // ライセンス取得エラー時コード・区分
        private static ErrorCodesAndType _errorType =
            new ErrorCodesAndType(MajorCode.ProgramError, MinorCode.PlayerBrowserIF, ProcessType.GetPurchasedPlayInfo);
    
        #region variable

        /// <summary>MainView用ViewModel</summary>
        private MainViewModel _mainViewModel;

        #endregion

        #region public

        /// <summary>コンストラクタ</summary>
        /// <param name="viewModel">MainView用ViewModel</param>
        public GetPurchasedPlayInfoModel(MainViewModel viewModel)
            : base(viewModel == null ? null : viewModel.WebServerSettings, viewModel.SelectedPlaylistItem as PurchasedPlaylistItem)
        {
            // A missing view model is rejected with an ArgumentNullAssert at argument index 0
            // under this process's error type.
            if (viewModel == null)
            {
                throw new ArgumentNullAssert("viewModel", 0, _errorType);
            }
            this._mainViewModel = viewModel;
        }
        #endregion

        #region override

        /// <summary>
        /// Serviceからのコールバック　Success の処理
        /// </summary>
        /// <param name="response"></param>
        protected override void Succsess(String response)
        {
            PurchasedPlayInfo newItem = null;
            try
            {
                // The PurchasedPlayInfo is built from the selected item and the raw response. If
                // construction throws, neither the item nor the view model is updated.
                newItem = new PurchasedPlayInfo(this._mainViewModel.SelectedPlaylistItem, response);
                this._mainViewModel.SelectedPlaylistItem.PlayInfo = newItem;
                this._mainViewModel.PlayInfo = newItem;
            }
            catch (CommonError commonErr)
            {
                // A CommonError from parsing is shown unchanged. Any other exception is wrapped
                // below in a new CommonError tagged PlayInfoParseError, which carries the response
                // and the exception message.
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
            // The base handler always receives -1, whatever code arrived; the real code is used
            // only in the branch below.
            base.Failed(response, -1);
            // -1 marks a network failure and shows the communication error. Any other value is a
            // web API code: it is appended to the error-code message text and recorded as 1000
            // plus the code, so code 3 becomes 1003.
            if (errorCode == -1)
            {
                this._mainViewModel.ShowErrorMessage(this._mainViewModel.MessageResource.Err_PlayerContenerIF_DL_ResultPostDL_License_Communication_Error, true, new CommonError("Network Error.", _errorType, CommonType.NetworkError, response));
            }
            else
            {
                this._mainViewModel.ShowErrorMessage(this._mainViewModel.MessageResource.ERR_LoginWindow_ErrorCode + errorCode, true, new CommonError("WebAPI Error.", _errorType, 1000 + errorCode));
            }
        }
        #endregion
   }
}
