/*
 * Loads a purchased playlist page by page. Each successful reply is appended to the main browser
 * view model's PurchasedPlaylist. While the list is not at its end, the next request is built from
 * the last item and sent again through the same instance. The first parameters come from the
 * selected purchased item or, failing that, the first-play entry of the init parameters. Any parse
 * or request failure shows an error and sets IsEndOfList, which stops further paging.
 */
using System;
using System.Linq;
using TORVATRA.Error;
using TORVATRA.Log;
using TORVATRA.Player.Data.WWW;
using TORVATRA.Player.Model.WebAPI;
using TORVATRA.Player.Settings;
using TORVATRA.Player.Silverlight.Settings;
using TORVATRA.Player.Silverlight.ViewModel;

namespace TORVATRA.Player.Silverlight.Model.WebAPI
{
    /// <summary>
    /// Web API のModel（Web API "Get Purchased Playlist"用）
    /// </summary>
    public class GetPurchasedPlaylistModel : GetPurchasedPlaylistModelBase
    {
        // ログ出力用
        private static Logger log = new Logger(typeof(GetPurchasedPlaylistModel));
        // ライセンス取得エラー時コード・区分
        private static ErrorCodesAndType _errorType =
            new ErrorCodesAndType(MajorCode.ProgramError, MinorCode.PlayerBrowserIF, ProcessType.GetPurchasedPlaylist);
    
        #region variable

        /// <summary>再生リスト取得API用パラメーター</summary>
        private System.Collections.Generic.IDictionary<string, string> parameter;
        /// <summary>MainView用ViewModel</summary>
        private MainBrowserViewModel _mainViewModel;

        #endregion

        #region public

        /// <summary>コンストラクタ</summary>
        /// <param name="viewModel">MainView用ViewModel</param>
        public GetPurchasedPlaylistModel(MainBrowserViewModel viewModel)
            : base(viewModel == null ? null : viewModel.WebServerSettings)
        {
            if (viewModel == null)
            {
                throw new ArgumentNullAssert("viewModel", 1, _errorType);
            }
            this._mainViewModel = viewModel;
            PurchasedPlaylistItem  item = viewModel.SelectedPlaylistItem as PurchasedPlaylistItem;
            if (item == null)
            {
                InitParams initParams = InitParams.getInstance();
                // Falls back to the entry at the FirstPlay index of InitParams. If that entry is
                // not a PurchasedPlaylistItem either, a ParameterException of type
                // TransitionFailureOfType is thrown.
                item = initParams.Playlist.Item[initParams.FirstPlay] as PurchasedPlaylistItem;
                if (item == null)
                {
                    throw new ParameterException("PurchasedPlaylistItem", 1, _errorType, CommonType.TransitionFailureOfType);
                }
            }
            // The first page's parameters come from the item's getPlaylistRequestParameter with
            // its default argument.
            this.parameter = item.getPlaylistRequestParameter();
        }

        #endregion

        #region override
        /// <summary>WEB APIのParameterを取得。</summary>
        protected override System.Collections.Generic.IDictionary<string, string> Parameters
        {
            get { return this.parameter; }
        }

        /// <summary>
        /// Serviceからのコールバック　Success の処理
        /// </summary>
        /// <param name="response"></param>
        protected override void Succsess(String response)
        {
            // The playlist is read once and used both for the append and for the end flag.
            PurchasedPlaylist playlist = this._mainViewModel.Playlist as PurchasedPlaylist;
            try
            {
                // Add parses the response and appends its items; the playlist is assigned back to
                // the view model only when that succeeds.
                playlist.Add(response);
                this._mainViewModel.Playlist = playlist;
            }
            catch (CommonError commonErr)
            {
                log.Error(WebAPIName + "解析失敗", commonErr);
                log.Error(response);
                this._mainViewModel.ShowErrorMessage(this._mainViewModel.MessageResource.Err_PlayerContenerIF_DL_ResultPostDL_License_Communication_Error, true, commonErr);
                // Marking the end and returning here skips the paging step below, so a bad page
                // ends loading.
                playlist.IsEndOfList = true;
                return;
            }
            catch (Exception expA)
            {
                log.Error(WebAPIName + "解析失敗", expA);
                log.Error(response);
                this._mainViewModel.ShowErrorMessage(this._mainViewModel.MessageResource.Err_PlayerContenerIF_DL_ResultPostDL_License_Communication_Error, true, new CommonError("Success Method Exception.", expA, _errorType, CommonType.WebInitParameterError, response, expA.Message));
                playlist.IsEndOfList = true;
                return;
            }

            // Each success triggers the next request. With three pages the chain runs request,
            // Succsess, request, Succsess, request, then a final Succsess that sees IsEndOfList
            // true and stops.
            if (!(playlist.IsEndOfList))
            {
                PurchasedPlaylistItem item = playlist.Item.Last() as PurchasedPlaylistItem;
                // Passing false on the last item builds the next page's parameters. Replacing the
                // field makes Parameters return them for the following execute call.
                this.parameter = item.getPlaylistRequestParameter(false);
                // Sends the next request with this same model instance, so its reply comes back to
                // this Succsess.
                base.execute();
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
            // Both branches end paging by setting IsEndOfList on the view model's playlist after
            // the message. -1 is tagged WebAPINetworkError; other codes are recorded as 1000 plus
            // the code.
            if (errorCode == -1)
            {
                this._mainViewModel.ShowErrorMessage(this._mainViewModel.MessageResource.Err_PlayerContenerIF_DL_ResultPostDL_License_Communication_Error, true, new CommonError("Network Error.", _errorType, CommonType.WebAPINetworkError, response));
                (this._mainViewModel.Playlist as PurchasedPlaylist).IsEndOfList = true;
            }
            else
            {
                this._mainViewModel.ShowErrorMessage(this._mainViewModel.MessageResource.ERR_LoginWindow_ErrorCode + errorCode, true, new CommonError("WebAPI Error.", _errorType, 1000 + errorCode));
                (this._mainViewModel.Playlist as PurchasedPlaylist).IsEndOfList = true;
            }
        }
        #endregion
   }
}
