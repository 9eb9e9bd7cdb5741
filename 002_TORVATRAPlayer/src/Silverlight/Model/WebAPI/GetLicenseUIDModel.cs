/*
 * Fetches license information and parses it into a LicenseInfo. The result either goes to a
 * caller-supplied callback or is stored in the shared settings, after which play-info setup is
 * retried. Without a login view model, the base receives the license key stored in EvteNorSettings
 * instead of login data. Optional success and failure callbacks replace the default handling: the
 * settings update, the error messages and the login-window retry. When the server rejects the
 * request, the stored license info is cleared and, for a MainLocalViewModel, the login window is
 * reopened with the same callbacks.
 */
using System;
using TORVATRA.Environment;
using TORVATRA.Error;
using TORVATRA.Log;
using TORVATRA.Player.Data;
using TORVATRA.Player.Model.WebAPI;
using TORVATRA.Player.Silverlight.Settings;
using TORVATRA.Player.Silverlight.ViewModel;

namespace TORVATRA.Player.Silverlight.Model.WebAPI
{
    /// <summary>
    /// Web API のModel（Web API "Get License UID"用）
    /// </summary>
    public class GetLicenseUIDModel : GetLicenseUIDModelBase
    {
        // ログ出力用
        private static Logger log = new Logger(typeof(GetLicenseUIDModel));
        // ライセンス取得エラー時コード・区分
        private new static ErrorCodesAndType _errorType =
            new ErrorCodesAndType(MajorCode.ProgramError, MinorCode.PlayerContenerIF, ProcessType.GetLicenseUIDModel);

        #region variable

        /// <summary>MainView用ViewModel</summary>
        private MainViewModel _mainViewModel;
        /// <summary>
        /// Optional. When set, it receives the parsed license instead of the default settings
        /// update and retry.
        /// </summary>
        private Action<LicenseInfo> _onSuccess;
        /// <summary>
        /// Optional. When set, it receives the response and the error code instead of any error
        /// message; parse failures pass -1 as the code.
        /// </summary>
        private Action<string, int> _onFailed;

        #endregion

        #region public

        /// <summary>コンストラクタ</summary>
        /// <param name="mainViewModel">MainView用ViewModel</param>
        /// <param name="loginViewModel">ログイン用ViewModel</param>
        /// <param name="onSuccess">成功時コールバック</param>
        /// <param name="onFailed">失敗時コールバック</param>
        public GetLicenseUIDModel(
            MainViewModel mainViewModel, LoginViewModel loginViewModel = null, Action<LicenseInfo> onSuccess = null, Action<string, int> onFailed = null)
            : base(mainViewModel == null ? null : mainViewModel.WebServerSettings,
                   loginViewModel == null ? null : loginViewModel.Model,
                   loginViewModel == null ? EvteNorSettings.getInstance().LicenseKey : null)
        {
            // The base call has already chosen its inputs. With a login view model, its Model is
            // passed and the license key is null; without one, the license key from
            // EvteNorSettings is passed instead.
            if (mainViewModel == null)
            {
                throw new ArgumentNullAssert("mainViewModel", 0, _errorType);
            }

            this._mainViewModel = mainViewModel;
            this._onSuccess = onSuccess;
            this._onFailed = onFailed;
        }
        #endregion

        #region override

        /// <summary>
        /// SSL化するかを取得する。（継承先フォルダで、環境判定し、判定結果を返す）
        /// </summary>
        protected override bool IsSSL
        {
            get
            {
                // SSL is used unless IsDevelopment is set and true. A null value gives
                // GetValueOrDefault false, so !(false && false) is true and SSL is on; a true
                // value gives !(true && true), so plain HTTP is used.
                return !(EvteNorSettings.getInstance().IsDevelopment.GetValueOrDefault() && EvteNorSettings.getInstance().IsDevelopment.HasValue);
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
                // The raw response is parsed first; a failure here skips both the callback and the
                // settings update.
                LicenseInfo licenseInfo = new LicenseInfo(response);
                if (_onSuccess != null)
                {
                    this._onSuccess(licenseInfo);
                }
                else
                {
                    // The default path stores the license globally, points the main view model's
                    // license process at the returned server URI, and retries play-info setup with
                    // it.
                    EvteNorSettings.getInstance().LicenseInfo = licenseInfo;
                    this._mainViewModel.LicenseProcessSettings.LicenseUri = licenseInfo.ServerUri;
                    this._mainViewModel.RetrySetPlayInfo();
                }
            }
            catch (CommonError commonErr)
            {
                log.Error(this.WebAPIName + "解析失敗", commonErr);
                log.Error(response);
                // With a failure callback, parse errors are passed to it with -1 and no message is
                // shown.
                if (this._onFailed != null)
                {
                    this._onFailed(response, -1);
                    return;
                }

                this._mainViewModel.ShowErrorMessage(this._mainViewModel.MessageResource.Err_PlayerContenerIF_DL_ResultPostDL_License_Communication_Error, true, commonErr);
            }
            catch (Exception expA)
            {
                log.Error(this.WebAPIName + "解析失敗", expA);
                log.Error(response);
                if (this._onFailed != null)
                {
                    this._onFailed(response, -1);
                    return;
                }

                this._mainViewModel.ShowErrorMessage(
                    this._mainViewModel.MessageResource.Err_PlayerContenerIF_DL_ResultPostDL_License_Communication_Error
                    , true, new CommonError("Success Method Exception.", expA, _errorType
                    , CommonType.SuccessMethodException, response, expA.Message)
                    );
            }
        }

        /// <summary>
        /// Serviceからのコールバック　失敗の共通処理
        /// </summary>
        /// <param name="response"></param>
        /// <param name="errorCode"></param>
        protected override void Failed(String response, int errorCode)
        {
            // The base handler always receives -1; the real code goes only to the callback or the
            // branch below.
            base.Failed(response, -1);
            // With a failure callback, it gets the real code and returns early. The default
            // handling below, including clearing the license info and reopening login, is then
            // skipped.
            if (this._onFailed != null)
            {
                this._onFailed(response, errorCode);
                return;
            }

            // -1 is treated as a network failure and leaves the stored license info in place; only
            // other codes clear it.
            if (errorCode == -1)
            {
                this._mainViewModel.ShowErrorMessage(
                    this._mainViewModel.MessageResource.Err_PlayerContenerIF_DL_ResultPostDL_License_Communication_Error
                    , true, new CommonError("Network Error.", _errorType, CommonType.NetworkError, response));
            }
            else
            {
                // Codes 301, 303, 307, 308 and every other code all show the same missing-account
                // message, with no CommonError attached.
                switch (errorCode)
                {
                    case 301:
                    case 303:
                    case 307:
                    case 308:
                        this._mainViewModel.ShowErrorMessage(this._mainViewModel.MessageResource.Err_PlayerContenerIF_DL_ResultPostDL_MissingAccount);
                        break;
                    default:
                        this._mainViewModel.ShowErrorMessage(this._mainViewModel.MessageResource.Err_PlayerContenerIF_DL_ResultPostDL_MissingAccount);
                        break;
                }

                // WEBログイン失敗時は、このWEBから取得した情報は無効化する。
                EvteNorSettings.getInstance().LicenseInfo = null;
                // Only a MainLocalViewModel can reopen login. It is given the same success and
                // failure callbacks, so a later attempt reports to the same caller.
                if (this._mainViewModel is MainLocalViewModel)
                    (this._mainViewModel as MainLocalViewModel).ShowLoginWindow(null, this._onSuccess, this._onFailed);
            }
        }
        #endregion
    }
}
