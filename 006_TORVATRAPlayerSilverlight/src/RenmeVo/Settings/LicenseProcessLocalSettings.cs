/*
 * License handling for the local, installed player. It works out whether a license UID is ready,
 * fetching one through a web API call when it is missing or has changed, and showing the login
 * window when the product ID is empty. Login prompts are capped by a retry counter that resets
 * when different play information is assigned and when the cap is reached. License errors either
 * route to the login prompt (guest user or bad content) or show a message. The license server
 * address has a fixed default that can be replaced but never cleared.
 */
using TORVATRA.Common;
using TORVATRA.Error;
using TORVATRA.Log;
using TORVATRA.Player.Data;
using TORVATRA.Player.Data.Local;
using TORVATRA.Player.Data.WWW;
using TORVATRA.Player.Model.WebAPI;
using TORVATRA.Player.Silverlight.Model.WebAPI;
using TORVATRA.Player.Silverlight.Setting;
using TORVATRA.Player.Silverlight.Settings;
using TORVATRA.Player.Silverlight.ViewModel;
using System;

namespace TORVATRA.Player.Silverlight.RenmeVo.Settings
{
    /// <summary>
    /// ローカル用ライセンス取得に関する設定
    /// </summary>
    public class LicenseProcessLocalSettings : AbstractLicenseProcessSettings, ILicenseProcessLocalSettings
    {
        /// <summary>
        /// ロガー
        /// </summary>
        private static Logger log = new Logger(typeof(LicenseProcessLocalSettings));

        /// <summary>
        /// エラー種類
        /// </summary>
        private static ErrorCodesAndType _errorType = new ErrorCodesAndType(MajorCode.Settings, MinorCode.DataBinding, ProcessType.RetryWait);

        /// <summary>
        /// ライセンスURL
        /// </summary>
        private Uri licenseUri = new Uri("http://mediarights.example/ppv/rightsmanager.asmx");

        /// <summary>
        /// ライセンス取得リトライ最大回数
        /// </summary>
        private static readonly int LOCAL_LICENSE_RETRY_MAX = 2;

        /// <summary>
        /// リトライ回数
        /// </summary>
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
                // A different object, or the first one assigned, resets the login retry counter.
                bool isSame = this.PlayInfo != null && this.PlayInfo == value;
                //再生情報
                base.PlayInfo = value;
                if (!isSame)
                {
                    log.Debug("リトライ処理値クリア");
                    _retryCount = 0;
                }
            }
        }

        /// <summary>
        /// ライセンスUIDの取得処理の実施
        /// </summary>
        /// <param name="mainViewModel">メインビューモデル</param>
        /// <param name="onSuccess">成功時の処理</param>
        /// <param name="onFailed">失敗時の処理</param>
        public bool ExcuteLicenseUidSetting(MainViewModel mainViewModel, Action<LicenseInfo> onSuccess = null, Action<string, int> onFailed = null)
        {
            // The checks run in order: missing license UID, then empty product ID, then a license
            // UID that differs from the current one. Only when all three pass does the method
            // report readiness.
            EvteNorSettings settings = EvteNorSettings.getInstance();

            // In the fetch branches the method returns false, and the callbacks are handed to the
            // web API call instead of being run here.
            if (settings.LicenseUid == "")
            {
                //ライセンスUIDが設定されていない場合webapiで取ってくる
                new GetWWWEnvironment(mainViewModel, null, onSuccess, onFailed).execute();
                // False tells the caller that the license UID is not ready yet and that the result
                // arrives through the callbacks.
                return false;
            }
            else if(settings.AppId == "")
            {
                //製品IDが空の場合はログイン画面を表示する
                ExecuteLicense(mainViewModel, 3);
                return false;
            }
            else if (settings.LicenseUid != settings.CurrentLicenseUid)
            {
                //アプリ起動時と起動後にユーザー設定を変更した場合
                new GetWWWEnvironment(mainViewModel, null, onSuccess, onFailed).execute();
                return false;
            }
            else
            {
                //そのまま
                if (onSuccess != null)
                {
                    // onSuccess receives null here, because no new license information was
                    // fetched.
                    onSuccess(null);
                }
                return true;
            }
        }

        /// <summary>
        /// ライセンス取得
        /// </summary>
        /// <param name="mainViewModel"></param>
        public void ExecuteLicense(MainViewModel mainViewModel, int errorCode)
        {
            // With a maximum of 2, the first two calls show the login window, the third resets the
            // counter and shows nothing, and a fourth shows it again.
            if (_retryCount >= LOCAL_LICENSE_RETRY_MAX)
            {
                //リトライ回数が上限
                _retryCount = 0;
                return;
            }
            // The counter is incremented before the type check, so a call with a non-local view
            // model still uses up one of the allowed attempts.
            _retryCount++;

            // The login window is shown only for the local main view model. For other view models
            // the call does nothing beyond counting.
            MainLocalViewModel mainLocalViewModel = mainViewModel as MainLocalViewModel;
            if (mainLocalViewModel != null)
            {
                //ログインウィンドウを表示
                mainLocalViewModel.ShowLoginWindow(
                    null,
                    null,
                    null
                    );
            }
        }

        /// <summary>
        /// ライセンスエラー
        /// </summary>
        /// <param name="viewModel">viewModel</param>
        public override void LicenseErrorBehavior(Common.ViewModelBase viewModel, int errorCode, int appendErrorCode)
        {
            // A null view model throws, and so does a view model that is not a main view model.
            if (viewModel == null)
            {
                throw new ArgumentNullAssert("viewModel", 0, _errorType, null, null);
            }

            MainViewModel mainViewModel = viewModel as MainViewModel;
            if (mainViewModel == null)
            {
                throw new ArgumentAssert("viewModel", 0, _errorType, CommonType.TypeMismatch, null, null);
            }

            // Code 3, a guest user, goes straight to the login prompt, subject to the retry cap.
            if (errorCode == 3)
            {
                log.Debug("ゲストユーザエラー");
                //再生にはログインが必要です
                ExecuteLicense(mainViewModel, errorCode);
                return;
            }

            string message = getErrorMessage(errorCode);
            log.Debug(string.Format("ライセンスエラー code={0} message={1}", errorCode, message));

            //内容不備の場合はエラーメッセージ表示後にログイン画面に遷移
            if (errorCode == 1)
            {
                // For code 1 the message is shown with the flag false, the saved license
                // information is cleared, and then the login prompt follows, subject to the cap.
                mainViewModel.ShowErrorMessage(message, false);
                // Clearing the saved license information means the next attempt does not reuse it.
                EvteNorSettings.getInstance().LicenseInfo = null;
                ExecuteLicense(mainViewModel, errorCode);
                return;
            }

            //独自で現在再生中のタイトルは再生不可的なエラーメッセージを作成しておく
            string errorMessage = (message != null) ? message : mainViewModel.MessageResource.Err_PlayerContenerIF_MediaFailed_Exception;
            // An unknown code falls back to the generic media failure text. Extra codes 0 and 6007
            // show only the message.
            if (appendErrorCode == 0 || appendErrorCode == 6007)
            {
                mainViewModel.ShowErrorMessage(errorMessage, true);
                return;
            }
            else
            {
                CommonError error = new CommonError(errorMessage, _errorType, appendErrorCode, errorCode, null);
                // Unlike the browser settings, other extra codes also pass true, along with an
                // error object carrying both codes.
                mainViewModel.ShowErrorMessage(errorMessage, true, error);
            }
        }

        /// <summary>
        /// ライセンスURL
        /// </summary>
        public override Uri LicenseUri
        {
            get
            {
                return this.licenseUri;
            }
            set
            {
                // A null assignment is ignored, so the address always keeps its last non-null
                // value, starting from the default.
                if (value != null)
                {
                    this.licenseUri = value;
                }
            }
        }
    }
}
