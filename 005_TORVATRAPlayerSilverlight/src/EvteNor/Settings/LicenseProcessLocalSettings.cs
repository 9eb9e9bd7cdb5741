/*
 * Decides what the installed (out-of-browser) player does when getting a license fails. It allows
 * up to two retries per play info and then shows the welcome window. A retry shows the login
 * window when no license key is saved. Otherwise it requests the account environment from the web
 * API again. Error code 1 also clears the stored license info. The license server URI has a fixed
 * default that can be replaced but never set to null.
 */
#region

using System;
using System.Windows;
using TORVATRA.Log;
using TORVATRA.Common;
using TORVATRA.Error;
using TORVATRA.Player.Data;
using TORVATRA.Player.Setting;
using TORVATRA.Player.Data.Local;
using TORVATRA.Player.Silverlight.Setting;
using TORVATRA.Player.Silverlight.Settings;
using TORVATRA.Player.Silverlight.ViewModel;

#endregion

namespace TORVATRA.Player.Silverlight.EvteNor.Settings
{
    /// <summary>
    /// ライセンス処理設定クラス
    /// </summary>
    public class LicenseProcessLocalSettings : AbstractLicenseProcessSettings, ILicenseProcessLocalSettings
    {
        /// <summary>
        /// The number of retries allowed before ExecuteLicense gives up and shows the welcome
        /// window.
        /// </summary>
        private static readonly Int32 LOCAL_LICENSE_RETRY_MAX = 2;
        private static Logger log = new Logger(typeof(LicenseProcessLocalSettings));

        /// <summary>
        /// Counts the retries made for the current play info. It goes back to 0 when the play info
        /// changes or the limit is reached.
        /// </summary>
        private Int32 _retryCount;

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
                // Assigning the same play info again (==) keeps the count, so the retry limit
                // still holds for it.
                bool isEqualsOldValue = (this.PlayInfo != null && this.PlayInfo == value);
                base.PlayInfo = value;
                if (!isEqualsOldValue)
                {
                    // 前回のライセンス取得した再生情報から変更されているなら値をクリアする
                    log.Debug("リトライ処理値クリア");
                    _retryCount = 0;
                }
            }
        }

        public void ExecuteLicense(MainViewModel mainViewModel, int errorCode)
        {
            // Worked example: the first call moves 0 to 1 and retries, the second moves 1 to 2 and
            // retries, and the third finds 2 ≥ 2 and gives up. The count is reset here so that a
            // later attempt starts with fresh retries.
            if (_retryCount >= LOCAL_LICENSE_RETRY_MAX)
            {
                // リトライ最大数に到達したのならエラーを表示する

                _retryCount = 0;

                mainViewModel.WelcomeWindowVisibility = Visibility.Visible;

                // The missing-account message is shown only for code 3. Other codes have already
                // shown their message before this call.
                if (errorCode == 3)
                {
                    // ゲストユーザエラー
                    mainViewModel.ShowErrorMessage(mainViewModel.MessageResource.Err_PlayerContenerIF_MediaFailed_MissingAccount, false, null);
                }

                mainViewModel.ErrorReset();
            }
            else
            {
                // The count is raised before either retry path, so a retry that only opens the
                // login window still uses up an attempt.
                _retryCount++;

                // リトライ未達のためリトライ処理を行う

                if (string.IsNullOrWhiteSpace(EvteNorSettings.getInstance().LicenseKey))
                {
                    // ライセンスキーなし
                    // ログイン表示
                    MainLocalViewModel mlvm = mainViewModel as MainLocalViewModel;
                    // The login window is opened only when the view model is a MainLocalViewModel.
                    // Otherwise this retry does nothing.
                    if (mlvm != null)
                    {
                        mlvm.ShowLoginWindow();
                    }
                    return;
                }
                else
                {
                    // ユーザアカウント情報取得のライセンス処理呼び出し
                    new TORVATRA.Player.Silverlight.Model.WebAPI.GetWWWEnvironment(mainViewModel, null).execute();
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

            MainViewModel mainViewModel = viewModel as MainViewModel;
            if (mainViewModel == null) throw new ArgumentAssert("viewModel", 0, _errorType, CommonType.InstanceCastError);

            // チェック終わり
            if (errorCode == 3)
            {
                // ゲストユーザエラー
                log.Debug("ゲストユーザエラー");
                // Code 3 (guest user) goes straight to the retry logic without showing a message
                // first.
                this.ExecuteLicense(mainViewModel, errorCode);
                return;
            }

            string message = this.getErrorMessage(errorCode);
            log.Debug(string.Format("ライセンスエラー code={0} message={1}", errorCode, message));
            // Code 1 shows its message, clears the stored LicenseInfo and then enters the retry
            // logic. All other codes only show an error.
            if (errorCode == 1)
            {
                mainViewModel.ShowErrorMessage(message, false, null);

                // ライセンス情報非表示
                LicenseInfo info = null;
                EvteNorSettings.getInstance().LicenseInfo = info;

                this.ExecuteLicense(mainViewModel, errorCode);
            }
            else
            {
                // If getErrorMessage does not know the code, the generic exception resource text
                // is used.
                string msg = message != null ? message
                                                            :  mainViewModel.MessageResource.Err_PlayerContenerIF_MediaFailed_Exception;
                // Extra code 0 or 6007 shows only the text. Any other extra code attaches a
                // CommonError that carries both codes.
                if (appendErrorCode == 0 || appendErrorCode == 6007)
                {
                    // エラーコードが取得できない場合or内部エラーによる場合
                    mainViewModel.ShowErrorMessage(msg, true, null);
                }
                else
                {
                    CommonError ce = new CommonError(msg, _errorType, appendErrorCode, errorCode);
                    mainViewModel.ShowErrorMessage(msg, true, ce);
                }
            }
        }

        /// <summary>
        /// The default license server address, used until a non-null URI is assigned.
        /// </summary>
        private Uri licenseUri = new Uri("http://mediarights.videostore.example/ppv/rightsmanager.asmx");

        /// <summary>
        /// ライセンスサーバのURI
        /// </summary>
        public override Uri LicenseUri
        {
            get{
                return licenseUri;
            }
            set{
                // A null value is ignored, so LicenseUri never returns null.
                if (value != null)
                {
                    licenseUri = value;
                }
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
