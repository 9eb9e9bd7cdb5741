/*
 * Handles license failures for the in-browser player and supplies the license server address taken
 * from the current play information. LicenseErrorBehavior checks that the view model is a
 * MainBrowserViewModel and then takes one of three paths: it shows the login error panel, retries
 * loading the play information once, or shows an error message. The _reTrying flag links the error
 * handler and the PlayInfo setter. Setting a different PlayInfo clears the flag, so each new item
 * gets one retry. Setting the same instance again keeps the flag.
 */
using TORVATRA.EvteNor.Silverlight.Events;
using System;
using System.Windows;
using TORVATRA.Environment;
using TORVATRA.Error;
using TORVATRA.Log;
using TORVATRA.Player.Data;
using TORVATRA.Player.Data.WWW;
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
using TORVATRA.Player.Silverlight.Setting;
using TORVATRA.Player.Silverlight.Utils;
using TORVATRA.Player.Silverlight.Settings;

namespace TORVATRA.Player.Silverlight.EvteNor.Settings
{
    /// <summary>
    /// ライセンス処理
    /// </summary>
    public class LicenseProcessBrowserSettings : AbstractLicenseProcessSettings
    {
        private static TORVATRA.Log.Logger log = new TORVATRA.Log.Logger(typeof(LicenseProcessBrowserSettings));

        /// <summary>エラータイプ</summary>
        private static ErrorCodesAndType _errorType = new ErrorCodesAndType(MajorCode.Common, MinorCode.Unknown, ProcessType.SilverlightPlayerView);

        /// <summary>再トライ</summary>
        private bool _reTrying = false;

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
                // This is true only when the old value is non-null and is the same reference as
                // the new one. For example, setting null over null or a new instance over an old
                // one yields false, which clears the retry flag.
                bool isEqualsOldValue = this.PlayInfo != null && this.PlayInfo == value;

                base.PlayInfo = value;

                if (!isEqualsOldValue)
                {
                    log.Debug("リトライ処理値クリア");
                    _reTrying = false;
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

            MainBrowserViewModel mainViewModel = viewModel as MainBrowserViewModel;

            if (mainViewModel == null)
            {
                throw new ArgumentAssert("viewModel", 0, _errorType, CommonType.PlayerViewModel, null, null);
            }

            // Code 3 is the case logged as a guest-user error; the loading animation is stopped
            // before the login error panel is made visible.
            if (errorCode == 3)
            {  
                log.Debug("ゲストユーザエラー");

                mainViewModel.Animation.Stop();

                mainViewModel.LoginErrorVisibility = Visibility.Visible;
            }
            else
            {
                // getErrorMessage is inherited; a null result means no message is mapped for this
                // code, which selects the retry path below.
                string errorMessage = this.getErrorMessage(errorCode);

                log.Debug("ライセンスエラー " + String.Format("code={0} message={1}", errorCode, errorMessage));

                if (errorMessage == null)
                {
                    if ( ! _reTrying )
                    {
                        _reTrying = true;
                        // Reloads the play information once; if the reload fails again with an
                        // unmapped code, the else branch below shows an error instead.
                        mainViewModel.RetrySetPlayInfo();
                    }
                    else
                    {
                        var message = errorMessage != null ? errorMessage : mainViewModel.MessageResource.Err_PlayerContenerIF_MediaFailed_MissingContents;

                        // Additional codes 0 and 6007 show the message with the flag true; any
                        // other additional code is wrapped together with the error code in a
                        // CommonError and passed with the flag false.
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
                else
                {
                    mainViewModel.ShowErrorMessage(errorMessage, true);
                }
            }
        }

        
        /// <summary>
        /// ライセンスサーバの URI
        /// </summary>
        public override Uri LicenseUri
        {
            get
            {
                if (PlayInfo == null)
                {
                    return null;
                }

                var purchasedPlayInfo = this.PlayInfo as PurchasedPlayInfo;

                if (purchasedPlayInfo != null)
                {
                    // Purchased and sample play information each carry their own license server
                    // address; any other IPlayInfo type yields null.
                    return purchasedPlayInfo.LisenseServerUri;
                }

                var samplePlayInfo = this.PlayInfo as SamplePlayInfo;

                if (samplePlayInfo != null)
                {
                    return samplePlayInfo.LisenseServerUri;
                }

                return null;
            }
        }
    }
}
