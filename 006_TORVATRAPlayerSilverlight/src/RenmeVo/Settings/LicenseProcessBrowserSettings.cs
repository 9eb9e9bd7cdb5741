/*
 * License-error handling and license server lookup for the browser player. A guest-user error
 * stops the loading animation and shows the login error. A code with a known message is shown at
 * once. An unknown code first asks the view model to retry setting the play information, and on a
 * second unknown error shows a missing-contents message, attaching an error object for most extra
 * codes. The one-shot retry flag is reset whenever a different play information object is
 * assigned. The license server address is taken from purchased or sample play information.
 */
using TORVATRA.Common;
using TORVATRA.Error;
using TORVATRA.Log;
using TORVATRA.Player.Data;
using TORVATRA.Player.Data.WWW;
using TORVATRA.Player.Silverlight.Settings;
using TORVATRA.Player.Silverlight.ViewModel;
using System;
using System.Windows;

namespace TORVATRA.Player.Silverlight.RenmeVo.Settings
{
    /// <summary>
    /// ブラウザ用ライセンス取得に関する設定
    /// </summary>
    public class LicenseProcessBrowserSettings : AbstractLicenseProcessSettings
    {
        /// <summary>
        /// ロガー
        /// </summary>
        private static Logger log = new Logger(typeof(LicenseProcessBrowserSettings));

        /// <summary>
        /// エラー種類
        /// </summary>
        private static ErrorCodesAndType _errorType = new ErrorCodesAndType(MajorCode.Settings, MinorCode.DataBinding, ProcessType.RetryWait);

        /// <summary>
        /// Set after the one automatic retry for an unknown error code, so a second unknown error
        /// shows a message instead of retrying again.
        /// </summary>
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
                // isSame uses reference equality and is false when there was no previous value, so
                // assigning any different object, or the first object, resets the retry flag.
                bool isSame = this.PlayInfo != null && this.PlayInfo == value;
                //再生情報
                base.PlayInfo = value;
                if (!isSame)
                {
                    log.Debug("リトライ処理値クリア");
                    _reTrying = false;
                }
            }
        }

        /// <summary>
        /// ライセンスエラー
        /// </summary>
        /// <param name="viewModel">viewModel</param>
        public override void LicenseErrorBehavior(ViewModelBase viewModel, int errorCode, int appendErrorCode)
        {
            // Passing null throws, and so does a view model that is not the browser main view
            // model.
            if (viewModel == null)
            {
                throw new ArgumentNullAssert("viewModel", 0, _errorType, null, null);
            }

            MainBrowserViewModel mainBrowserViewModel = viewModel as MainBrowserViewModel;

            if (mainBrowserViewModel == null)
            {
                throw new ArgumentAssert("viewModel", 0, _errorType, CommonType.TypeMismatch, null, null);
            }

            // Code 3 is handled as a guest-user error. The animation is stopped and the login
            // error is made visible, with no message or retry.
            if (errorCode == 3)
            {
                log.Debug("ゲストユーザエラー");
                mainBrowserViewModel.Animation.Stop();
                mainBrowserViewModel.LoginErrorVisibility = Visibility.Visible; //表示
                return;
            }

            // A null message means the error code has no known text, which selects the retry path
            // below.
            string message = getErrorMessage(errorCode);
            log.Debug(string.Format("ライセンスエラー code={0} message={1}", errorCode, message));
            if (message != null)
            {
                mainBrowserViewModel.ShowErrorMessage(message, true);
            }
            else
            {
                // エラーコードが見つからない場合
                if (!_reTrying)
                {
                    // 再試行が行われてないならば
                    _reTrying = true;
                    // This retry happens once for each play information object. The flag is
                    // cleared only when a different play information object is assigned.
                    mainBrowserViewModel.RetrySetPlayInfo();
                }
                else
                {
                    // 再試行のあとでもだめだったら
                    //独自で現在再生中のタイトルは再生不可的なエラーメッセージを作成しておく
                    string errorMessage = (message != null) ? message : mainBrowserViewModel.MessageResource.Err_PlayerContenerIF_MediaFailed_MissingContents;

                    // In this branch message is always null, so the missing-contents text is used.
                    // Extra codes 0 and 6007 show it with the flag set to true, and any other
                    // extra code shows it with the flag false plus an error object.
                    if ((appendErrorCode == 0) || (appendErrorCode == 6007))
                    {
                        mainBrowserViewModel.ShowErrorMessage(errorMessage, true);
                    }
                    else
                    {
                        // The error object carries the extra code and the license error code
                        // alongside the message.
                        CommonError error = new CommonError(errorMessage, _errorType, appendErrorCode, errorCode, null);
                        mainBrowserViewModel.ShowErrorMessage(errorMessage, false, error);
                    }
                }
            }
        }

        /// <summary>
        /// ライセンス
        /// </summary>
        public override Uri LicenseUri
        {
            get
            {
                // With no play information there is no license server, and null is returned.
                if (PlayInfo == null)
                {
                    return null;
                }

                // Purchased play information is checked first, then sample play information. Any
                // other kind returns null.
                PurchasedPlayInfo purchasedPlayInfo = PlayInfo as PurchasedPlayInfo;
                if (purchasedPlayInfo != null)
                {
                    return purchasedPlayInfo.LisenseServerUri;
                }
                else if (PlayInfo is SamplePlayInfo)
                {
                    SamplePlayInfo playInfo = PlayInfo as SamplePlayInfo;
                    return playInfo.LisenseServerUri;
                }
                else
                {
                    // ブラウザ版用PlayInfo以外がわたる事はない
                    return null;
                }
            }
        }
    }
}
