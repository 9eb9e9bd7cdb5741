/*
 * Asks the web server whether it runs a development environment, then starts the license UID
 * request. Root text of "yes" sets the development flag, both in the global settings and in the
 * main view model's web server settings. Whether open-API settings exist decides between the
 * open-API and the regular license UID model. The login view model and both callbacks are optional
 * and are handed on unchanged to that next request. Errors go to the failure callback when one was
 * given, and otherwise to an error message on the main view model.
 */
using System;
using System.Collections.Generic;
using System.Xml.Linq;
using TORVATRA.Error;
using TORVATRA.Log;
using TORVATRA.Player.Data;
using TORVATRA.Player.Settings;
using TORVATRA.Player.Model.WebAPI;
using TORVATRA.Player.Silverlight.Settings;
using TORVATRA.Player.Silverlight.ViewModel;

namespace TORVATRA.Player.Silverlight.Model.WebAPI
{
    public class GetWWWEnvironment : AbstractWebAPIModel
    {
        private MainViewModel _mainViewModel;
        private LoginViewModel _loginViewModel;
        /// <summary>
        /// Both callbacks may be null. A null failure callback means errors are shown as messages
        /// instead of being reported back.
        /// </summary>
        private Action<LicenseInfo> _onSuccess;
        private Action<string, int> _onFailed;

        private static Logger log = new Logger(typeof(GetWWWEnvironment));
        private static ErrorCodesAndType _errorType = new ErrorCodesAndType(MajorCode.WebAPI, MinorCode.Common, ProcessType.GetWWWEnvironment);

        public GetWWWEnvironment(MainViewModel mainViewModel, LoginViewModel loginViewModel = null, Action<LicenseInfo> onSuccess = null, Action<string, int> onFailed = null)
            : base(mainViewModel == null ? null : mainViewModel.WebServerSettings)
        {
            if (mainViewModel == null) { throw new ArgumentNullAssert("mainViewModel", 0, _errorType); }

            _mainViewModel = mainViewModel;
            _loginViewModel = loginViewModel;
            _onSuccess = onSuccess;
            _onFailed = onFailed;
        }

        protected override string ActionName
        {
            get { return "isdev"; }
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

                if (element.Value == null) { throw new ParameterNullException("isdev", 1, _errorType); }
                // Whitespace-only text is rejected before any flag is written, so the settings
                // keep their earlier values.
                if (string.IsNullOrWhiteSpace(element.Value)) { throw new ParameterEmptyException("isdev", 1, _errorType); }

                // The comparison is exact and case-sensitive: "yes" gives true, while "Yes" or
                // "no" gives false.
                EvteNorSettings.getInstance().IsDevelopment = "yes".Equals(element.Value); 
                // The view model's copy is read back from the global value just stored, so both
                // hold the same flag.
                _mainViewModel.WebServerSettings.IsDevelopment = EvteNorSettings.getInstance().IsDevelopment ?? false;


                // The next request is started inside the try, so exceptions thrown while starting
                // it are caught and reported below as failures of this call.
                if (EvteNorSettings.getInstance().OpenApiSettings != null)
                {
                    new GetLicenseUIDOpenApiModel(_mainViewModel, _loginViewModel, _onSuccess, _onFailed).executeSettingLicenseUid();
                }
                else
                {
                    new GetLicenseUIDModel(_mainViewModel, _loginViewModel, _onSuccess, _onFailed).execute();
                }
            }
            catch (CommonError ex)
            {
                log.Error(WebAPIName + "解析失敗", ex);
                log.Error(response);
                // When a failure callback exists, the caller gets -1 and no message is shown. This
                // holds in all three handlers.
                if (_onFailed != null) { _onFailed(response, -1); return; }
                _mainViewModel.ShowErrorMessage(_mainViewModel.MessageResource.Err_PlayerContenerIF_DL_ResultPostDL_License_Communication_Error, true, ex);
                return;
            }
            catch (System.Xml.XmlException ex)
            {
                log.Error(WebAPIName + "解析失敗", ex);
                log.Error(response);
                if (_onFailed != null) { _onFailed(response, -1); return; }
                _mainViewModel.ShowErrorMessage(_mainViewModel.MessageResource.Err_PlayerContenerIF_DL_ResultPostDL_License_Communication_Error, true, new CommonError("Success Method Exception.", ex, _errorType, CommonType.ElementObjectNotFound, response, ex.Message));
                return;
            }
            catch (Exception e)
            {
                log.Error(WebAPIName + "解析失敗", e);
                log.Error(response);
                if (_onFailed != null) { _onFailed(response, -1); return; }
                _mainViewModel.ShowErrorMessage(_mainViewModel.MessageResource.Err_PlayerContenerIF_DL_ResultPostDL_License_Communication_Error, true, new CommonError("Success Method Exception.", e, _errorType, CommonType.DefaultException, response, e.Message));
                return;
            }
        }

        protected override void Failed(string response, int errorCode)
        {
            base.Failed(response, -1);
            // The base handler gets -1. When a failure callback exists, it receives the original
            // code and nothing else happens here.
            if (_onFailed != null) { _onFailed(response, errorCode); return; }

            //-1は通信エラー
            if (errorCode == -1)
            {
                _mainViewModel.ShowErrorMessage(_mainViewModel.MessageResource.Err_PlayerContenerIF_DL_ResultPostDL_License_Communication_Error, true, new CommonError("Network Error.", _errorType, CommonType.NetworkError, response));
            }
            else
            {
                switch (errorCode)
                {
                    //ライセンス未所持
                    case 301:
                    // These codes show the missing-account message without an attached
                    // CommonError.
                    case 303:
                    case 307:
                    case 308:
                        _mainViewModel.ShowErrorMessage(_mainViewModel.MessageResource.Err_PlayerContenerIF_DL_ResultPostDL_MissingAccount, false);
                        break;
                    default:
                        // For example, code 400 shows the error-code text followed by "400", with
                        // a category of WebAPIErrorStart plus 400.
                        _mainViewModel.ShowErrorMessage(_mainViewModel.MessageResource.ERR_LoginWindow_ErrorCode + errorCode, false, new CommonError("WebAPI Error.", _errorType, CommonType.WebAPIErrorStart + errorCode));
                        break;
                }
            }
        }

        public override string WebAPIName
        {
            get { return "WWWサーバーの環境確認"; }
        }
    }
}
