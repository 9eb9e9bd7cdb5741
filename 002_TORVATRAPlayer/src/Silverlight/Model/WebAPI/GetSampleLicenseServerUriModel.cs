/*
 * Handles the reply of the parameterless, plain-HTTP "sample" web API call. The text of the
 * reply's root element becomes a URI. That URI is pushed into every sample play info in the main
 * view model's playlist and into its license process settings. When the startup parameters ask for
 * auto play and list at least one item, the item at the first-play index is reassigned as the
 * current play info. Parse failures and server errors both end in an error message on the main
 * view model, not in an exception to the caller.
 */
using System;
using System.Collections.Generic;
using System.Xml.Linq;
using TORVATRA.Error;
using TORVATRA.Log;
using TORVATRA.Player.Data;
using TORVATRA.Player.Data.WWW;
using TORVATRA.Player.Model.WebAPI;
using TORVATRA.Player.Settings;
using TORVATRA.Player.Silverlight.ViewModel;

namespace TORVATRA.Player.Silverlight.Model.WebAPI
{
    public class GetSampleLicenseServerUriModel : AbstractWebAPIModel
    {
        private MainBrowserViewModel _mainViewModel;
        private static Logger log = new Logger(typeof(GetSampleLicenseServerUriModel));
        private static ErrorCodesAndType _errorType = new ErrorCodesAndType(MajorCode.WebAPI, MinorCode.Sample, ProcessType.GetSampleLicenseServerUri);

        public GetSampleLicenseServerUriModel(MainBrowserViewModel viewModel)
            : base(viewModel == null ? null : viewModel.WebServerSettings)
        {
            // The conditional in the base call avoids dereferencing a null view model, which
            // leaves the null check to this line.
            if (viewModel == null) { throw new ArgumentNullAssert("viewModel", 0, _errorType); }
            _mainViewModel = viewModel;
        }

        protected override string ActionName
        {
            get { return "sample"; }
        }

        protected override IDictionary<string, string> Parameters
        {
            get { return null; }
        }

        protected override bool IsSSL
        {
            get { return false; }
        }

        protected override void Succsess(string response)
        {
            try
            {
                XElement element = XElement.Parse(response);

                // The reply must be a single root element named license_server_uri whose text is
                // the URI. Any other root name throws here, and that exception is handled by the
                // general catch at the end.
                if (!"license_server_uri".Equals(element.Name.ToString())) 
                {
                    throw new ArgumentNullException("license_server_uri element value is null or empty");
                }

                // Empty or relative text makes this constructor throw, and that also lands in the
                // general catch.
                Uri uri = new Uri(element.Value);

                //サンプルPlayinfoにライセンスサーバーUriをセット
                foreach (IPlaylistItem item in _mainViewModel.Playlist.Item)
                {
                    // Items whose play info is not a SamplePlayInfo are left untouched.
                    SamplePlayInfo sampleItem = item.PlayInfo as SamplePlayInfo;
                    if (sampleItem != null)
                    {
                        sampleItem.LisenseServerUri = uri;
                    }
                }

                //ライセンスセッティングにライセンスサーバーUriをセット
                _mainViewModel.LicenseProcessSettings.LicenseUri = uri;

                //自動再生の場合は再度プレイ情報更新
                InitParams initParams = InitParams.getInstance(null);

                // Only the item at FirstPlay is used. A FirstPlay outside the list throws into the
                // general catch. A non-sample item raises a CommonError that the first catch
                // reports.
                if (InitParams.getInstance(null).AutoPlay && initParams.Playlist.Item.Count > 0)
                {
                    SamplePlaylistItem sampleItem = initParams.Playlist.Item[initParams.FirstPlay] as SamplePlaylistItem;
                    if(sampleItem == null) throw new CommonError("SamplePlaylistItem item is not sample.",_errorType,CommonType.SampleSetManipulationError);

                    _mainViewModel.PlayInfo = sampleItem.PlayInfo;
                }
            }
            catch (CommonError er)
            {
                // All three handlers log the raw response and show the same license communication
                // message. They differ only in the CommonError they pass, whose category matches
                // the kind of exception caught.
                log.Error(WebAPIName + "解析失敗", er);
                log.Error(response);
                _mainViewModel.ShowErrorMessage(_mainViewModel.MessageResource.Err_PlayerContenerIF_DL_ResultPostDL_License_Communication_Error, true, er);
                return;
            }
            catch (System.Xml.XmlException ex)
            {
                log.Error(WebAPIName + "解析失敗", ex);
                log.Error(response);
                _mainViewModel.ShowErrorMessage(_mainViewModel.MessageResource.Err_PlayerContenerIF_DL_ResultPostDL_License_Communication_Error, true, new CommonError("Success Method Exception.", ex, _errorType, CommonType.ElementObjectNotFound, response, ex.Message));
                return;
            }
            catch (Exception e)
            {
                log.Error(WebAPIName + "解析失敗", e);
                log.Error(response);
                _mainViewModel.ShowErrorMessage(_mainViewModel.MessageResource.Err_PlayerContenerIF_DL_ResultPostDL_License_Communication_Error, true, new CommonError("Success Method Exception.", e, _errorType, CommonType.DefaultException, response, e.Message));
                return;
            }
        }

        protected override void Failed(string response, int errorCode)
        {
            // The base handler always receives -1. The real code is used only below, to pick the
            // message.
            base.Failed(response, -1);
            //-1は通信エラー
            if (errorCode == -1)
            {
                _mainViewModel.ShowErrorMessage(_mainViewModel.MessageResource.Err_PlayerContenerIF_DL_ResultPostDL_License_Communication_Error, true, new CommonError("Network Error.", _errorType, CommonType.NetworkError, response));
            }
            else
            {
                // The server code is appended to the message text and added to WebAPIErrorStart
                // for the category. For example, code 12 shows the error-code text followed by
                // "12".
                _mainViewModel.ShowErrorMessage(_mainViewModel.MessageResource.ERR_LoginWindow_ErrorCode + errorCode, true, new CommonError("WebAPI Error.", _errorType, CommonType.WebAPIErrorStart + errorCode));
            }
        }

        public override string WebAPIName
        {
            get { return "サンプルライセンスサーバーURL取得"; }
        }
    }
}
