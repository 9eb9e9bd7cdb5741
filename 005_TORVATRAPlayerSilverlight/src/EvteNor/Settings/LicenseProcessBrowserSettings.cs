/*
 * Decides what the in-browser player does when getting a license fails, and supplies the license
 * server URI from the current play info. A guest-user error shows the login prompt. A code with a
 * known message shows that message. An unknown error is retried once per play info through the
 * view model, and a second unknown error shows a generic error. The retry flag is cleared whenever
 * a different play info is assigned.
 */
#region 使用

using System;
using TORVATRA.Log;
using TORVATRA.Common;
using TORVATRA.Error;
using TORVATRA.Player.Data;
using TORVATRA.Player.Setting;
using TORVATRA.Player.Data.WWW;
using TORVATRA.Player.Silverlight.Setting;
using TORVATRA.Player.Silverlight.Settings;
using TORVATRA.Player.Silverlight.ViewModel;

#endregion 使用

namespace TORVATRA.Player.Silverlight.EvteNor.Settings
{
    /// <summary>
    /// ライセンス処理設定クラス
    /// </summary>
    public class LicenseProcessBrowserSettings : AbstractLicenseProcessSettings
    {
        private static Logger log = new Logger(typeof(LicenseProcessBrowserSettings));
        /// <summary>
        /// True once the single allowed retry has been used for the current play info.
        /// </summary>
        private bool _reTrying;

        /// <summary>
        /// 再生情報の値の変更されたら呼ばれる
        /// </summary>
        public override IPlayInfo PlayInfo
        {
            get
            {
                return base.PlayInfo;
            }
            set
            {
                // The comparison uses ==, so assigning the same play info again keeps the retry
                // state. Any other value, including null, clears it.
                bool isEqualsOldValue = (this.PlayInfo != null && this.PlayInfo == value);
                base.PlayInfo = value;
                if (!isEqualsOldValue)
                {
                    // 前回のライセンス取得した再生情報から変更されているなら値をクリアする
                    log.Debug("リトライ処理値クリア");
                    _reTrying = false;
                }
            }
        }

        /// <summary>
        /// ライセンス取得エラー時の挙動
        /// </summary>
        public override void LicenseErrorBehavior(ViewModelBase viewModel, int errorCode, int appendErrorCode)
        {
            // 以下チェック処理
            if (viewModel == null) throw new ArgumentNullAssert("viewModel", 0, _errorType);

            MainBrowserViewModel mainBrowserViewModel = viewModel as MainBrowserViewModel;
            // Only MainBrowserViewModel is accepted, because this path needs its Animation,
            // LoginErrorVisibility and RetrySetPlayInfo members.
            if (mainBrowserViewModel == null) throw new ArgumentAssert("viewModel", 0, _errorType, CommonType.InstanceCastError);

            // チェック終わり
            if (errorCode == 3)
            {
                // ゲストユーザエラー
                log.Debug("ゲストユーザエラー");
                // Error code 3 (guest user) stops the animation and shows the login error, and
                // neither a retry nor an error message follows.
                mainBrowserViewModel.Animation.Stop();
                mainBrowserViewModel.LoginErrorVisibility = System.Windows.Visibility.Visible;
                return;
            }

            string message = this.getErrorMessage(errorCode);
            log.Debug(string.Format("ライセンスエラー code={0} message={1}", errorCode, message));
            // A code that getErrorMessage knows shows its message at once and does not use the
            // retry.
            if (message != null)
            {
                mainBrowserViewModel.ShowErrorMessage(message, true, null);
            }
            else if (!_reTrying)
            {
                // リトライしていない場合はリトライを行う
                _reTrying = true;
                // The flag is set before the retry starts, so a failure reported during the retry
                // goes to the final branch and does not retry again.
                mainBrowserViewModel.RetrySetPlayInfo();
            }
            else
            {
                // This branch is reached only when message is null, so msg is always the
                // missing-contents resource text.
                string msg = message != null ? message
                                                            : mainBrowserViewModel.MessageResource.Err_PlayerContenerIF_MediaFailed_MissingContents;
                // Extra code 0 or 6007 shows only the text. Any other extra code is wrapped in a
                // CommonError together with the main code.
                if (appendErrorCode == 0 || appendErrorCode == 6007)
                {
                    // エラーコードが取得できない場合or内部エラーによる場合
                    mainBrowserViewModel.ShowErrorMessage(msg, true, null);
                }
                else
                {
                    CommonError ce = new CommonError(msg, _errorType, appendErrorCode, errorCode);
                    mainBrowserViewModel.ShowErrorMessage(msg, false, ce);
                }
            }
        }

        /// <summary>
        /// ライセンスサーバのURI
        /// </summary>
        public override Uri LicenseUri
        {
            get
            {
                if (this.PlayInfo == null) return null;

                // Purchased and sample play info each carry their own server URI. Any other kind
                // of play info gives null.
                PurchasedPlayInfo purchased = this.PlayInfo as PurchasedPlayInfo;
                if (purchased != null)
                {
                    return purchased.LisenseServerUri;
                }

                SamplePlayInfo sample = this.PlayInfo as SamplePlayInfo;
                if (sample != null)
                {
                    return sample.LisenseServerUri;
                }

                return null;
            }
        }

        /// <summary>
        /// エラーコードと内部エラー番号
        /// </summary>
        private static ErrorCodesAndType _errorType = new ErrorCodesAndType(MajorCode.SLError,
                                                                                                                                                MinorCode.GetItemInfo1
                                                                                                                                                , ProcessType.LicenseProcessSettingsLookAt);
    }
}
