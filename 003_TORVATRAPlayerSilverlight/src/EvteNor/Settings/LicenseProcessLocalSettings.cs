/*
 * Handles license failures for the out-of-browser player, retrying authentication a limited number
 * of times before falling back to the welcome window. LicenseErrorBehavior sends codes 3 and 1
 * into ExecuteLicense. ExecuteLicense either asks for a login or re-fetches the environment
 * through GetWWWEnvironment; once _retryCount reaches LOCAL_LICENSE_RETRY_MAX, it resets the
 * counter and shows the welcome window. Other codes only display an error. The PlayInfo setter
 * clears _retryCount whenever a different play information instance is assigned, so the retry
 * budget is per item.
 */
using TORVATRA.EvteNor.Silverlight.Events;
using System;
using System.Windows;
using TORVATRA.Common;
using TORVATRA.Environment;
using TORVATRA.Error;
using TORVATRA.Log;
using TORVATRA.Player.Data;
using TORVATRA.Player.Error;
using TORVATRA.Player.Silverlight.ViewModel;
using TORVATRA.Player.Silverlight.Events;
using TORVATRA.Player.Silverlight.Model;
using TORVATRA.Player.View;
using TORVATRA.Util;
using TORVATRA.EventRouter;
using TORVATRA.Player.Silverlight.Message;
using TORVATRA.Player.Silverlight.Events;
using TORVATRA.Player.Silverlight.View;
using TORVATRA.Player.Silverlight.Model.WebAPI;
using TORVATRA.Player.Silverlight.Setting;
using TORVATRA.Player.Silverlight.Settings;

namespace TORVATRA.Player.Silverlight.EvteNor.Settings
{
    /// <summary>
    /// ライセンス処理
    /// </summary>
    public class LicenseProcessLocalSettings : AbstractLicenseProcessSettings, ILicenseProcessLocalSettings
    {
        /// <summary>
        /// With the value 2, the first two calls to ExecuteLicense retry (the count goes from 0 to
        /// 1, then from 1 to 2), and the third call gives up and resets the count to 0.
        /// </summary>
        private static readonly int LOCAL_LICENSE_RETRY_MAX = 2;

        private static TORVATRA.Log.Logger log = new TORVATRA.Log.Logger(typeof(LicenseProcessLocalSettings));

        /// <summary>エラータイプ</summary>
        private static ErrorCodesAndType _errorType = new ErrorCodesAndType(MajorCode.Common, MinorCode.Unknown, ProcessType.SilverlightPlayerView);

        /// <summary>リトライ回数</summary>
        private int _retryCount = 0;

        /// <summary>
        /// 再生情報
        /// </summary>
        public override IPlayInfo PlayInfo
        {
            get
            {
                return base.PlayInfo;
            }
            set
            {
                // Only assigning the current non-null instance again keeps the retry count; null
                // over null or any other instance resets it.
                bool isEqualsOldValue = this.PlayInfo != null && this.PlayInfo == value;

                base.PlayInfo = value;

                if (!isEqualsOldValue)
                {
                    log.Debug("リトライ処理値クリア");
                    _retryCount = 0;
                }
            }
        }

        /// <summary>
        /// 認証処理
        /// </summary>
        /// <param name="mainViewModel">mainViewModel</param>
        /// <param name="errorCode">errorCode</param>
        public void ExecuteLicense(MainViewModel mainViewModel, int errorCode)
        {
            if (_retryCount >= LOCAL_LICENSE_RETRY_MAX)
            {
                // リトライ回数をクリア
                _retryCount = 0;

                // ログインウィンドウの表示
                mainViewModel.WelcomeWindowVisibility = Visibility.Visible;

                // Only code 3 adds the missing-account message, because for code 1
                // LicenseErrorBehavior has already shown a message; ErrorReset runs in both cases
                // after the welcome window is made visible.
                if (errorCode == 3)
                {
                    mainViewModel.ShowErrorMessage(mainViewModel.MessageResource.Err_PlayerContenerIF_MediaFailed_MissingAccount, false);
                }
                mainViewModel.ErrorReset();
            }
            else
            {
                // The count is raised before the attempt starts, so it counts attempts begun, not
                // failures seen.
                _retryCount++;

                // With no stored license key, a login window is requested, but only when the view
                // model is a MainLocalViewModel; otherwise the call only counts. With a key
                // present, GetWWWEnvironment is run for the view model.
                if (String.IsNullOrWhiteSpace(EvteNorSettings.getInstance().LicenseKey))
                {
                    MainLocalViewModel mainLocalViewModel = mainViewModel as MainLocalViewModel;

                    if (mainLocalViewModel != null)
                    {
                        mainLocalViewModel.ShowLoginWindow();
                    }
                }
                else
                {
                    new GetWWWEnvironment(mainViewModel).execute();
                }
            }
        }


        /// <summary>
        /// ライセンス処理エラー値に対しての処理
        /// </summary>
        /// <param name="viewModel"></param>
        /// <param name="errorCode"></param>
        /// <param name="appendErrorCode"></param>
        public override void LicenseErrorBehavior(TORVATRA.Common.ViewModelBase viewModel, int errorCode, int appendErrorCode)
        {
            if (viewModel == null)
            {
                throw new ArgumentNullAssert("viewModel", 0, _errorType, null, null);
            }

            // Unlike the browser settings, any MainViewModel is accepted here.
            MainViewModel mainViewModel = viewModel as MainViewModel;

            if (mainViewModel == null)
            {
                throw new ArgumentAssert("viewModel", 0, _errorType, CommonType.PlayerViewModel, null, null);
            }

            // Code 3, logged as a guest-user error, goes straight to the retry logic without
            // showing a message first.
            if (errorCode == 3)
            {
                log.Debug("ゲストユーザエラー");

                ExecuteLicense(mainViewModel, errorCode);
            }
            else
            {
                string errorMessage = this.getErrorMessage(errorCode);

                log.Debug("ライセンスエラー " + String.Format("code={0} message={1}", errorCode, errorMessage));

                // For code 1, the mapped message is shown and the stored LicenseInfo is cleared
                // before ExecuteLicense runs, so the retry starts with no license info in
                // EvteNorSettings.
                if (errorCode == 1)
                {
                    mainViewModel.ShowErrorMessage(errorMessage, false);
                    EvteNorSettings.getInstance().LicenseInfo = null;

                    ExecuteLicense(mainViewModel, errorCode);
                }
                else
                {
                    // Any other code shows an error without retrying, falling back to the generic
                    // exception message when getErrorMessage returns null; additional codes 0 and
                    // 6007 use the flag true, while others attach a CommonError built from both
                    // codes.
                    var message = errorMessage != null ? errorMessage : mainViewModel.MessageResource.Err_PlayerContenerIF_MediaFailed_Exception;

                    if (appendErrorCode == 0 || appendErrorCode == 6007)
                    {
                        mainViewModel.ShowErrorMessage(message, true);
                    }
                    else
                    {
                        var errorObject = new CommonError(message, _errorType, appendErrorCode, errorCode);

                        mainViewModel.ShowErrorMessage(message, false, errorObject);
                    }
                }
            }
        }
        private Uri licenseUri = new Uri("http://license.video.example/ppv/rightsmanager.asmx");
        /// <summary>
        /// ライセンスサーバの URI
        /// </summary>
        public override Uri LicenseUri
        {
            get
            {
                return licenseUri;
            }
            set
            {
                // Null assignments are ignored, so LicenseUri never returns null.
                if(value != null)
                {
                    licenseUri = value;
                }
            }
        }
    }

}
