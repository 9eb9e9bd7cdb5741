/*
 * Backs the login dialog. A LoginModelBase holds the ID and password and builds the OK and Close
 * commands from handlers passed in by this class. OK runs GetWWWEnvironment with the caller's
 * success and failure callbacks, then closes the dialog with true. If that throws, it logs the
 * error, closes with false and reports failure. Close and the Escape key both end the same way:
 * the dialog closes with false, the failure callback runs, and the main view model resets its
 * error state.
 */
using System;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;

using TORVATRA.Common;
using TORVATRA.Error;
using TORVATRA.Log;
using TORVATRA.Player.Data;
using TORVATRA.Player.Model.ControlAPI;
using TORVATRA.Player.Model.WebAPI;
using TORVATRA.Player.Silverlight.Model.WebAPI;

namespace TORVATRA.Player.Silverlight.ViewModel
{
    /// <summary>
    /// ログインのモデル
    /// </summary>
    public class LoginViewModel : ViewModelBase
    {
        #region Private Fields
        private static Logger log = new Logger(typeof(LoginViewModel));

        /// <summary>ログインを開く時に発生するエラーの型</summary>
        private static ErrorCodesAndType _errorType = new ErrorCodesAndType(MajorCode.OH.Core, MinorCode.PlayerSL.LoginViewModel, ProcessType.SL_Login);

        /// <summary>メイン画面のモデル</summary>
        private MainViewModel _mainViewModel;

        /// <summary>ログインのウィンドウコントローラ</summary>
        private ChildWindow _loginWindowControl;

        /// <summary>ログイン成功時に実行されるアクション</summary>
        private Action<LicenseInfo> _onSuccess;

        /// <summary>ログイン失敗時に実行されるアクション</summary>
        private Action<string, int> _onFailed;
        #endregion

        /// <summary>
        /// コンストラクタ
        /// </summary>
        /// <param name="mainViewModel">メイン画面のモデル</param>
        /// <param name="loginWindowControl">ログインのウィンドウコントローラ</param>
        public LoginViewModel(MainViewModel mainViewModel, ChildWindow loginWindowControl, Action<LicenseInfo> onSuccess = null, Action<string, int> onFailed = null)
        {
            // Each missing argument throws with the Index of its position, Zero for the first and
            // One for the second; the callbacks may be null.
            if (mainViewModel == null)
            {
                throw new ArgumentNullAssert("mainViewModel", Index.Zero, _errorType, null);
            }

            if (loginWindowControl == null)
            {
                throw new ArgumentNullAssert("loginWindowControl", Index.One, _errorType, null);
            }

            this._mainViewModel      = mainViewModel;
            this._loginWindowControl = loginWindowControl;
            this._onSuccess          = onSuccess;
            this._onFailed           = onFailed;

            // The model receives this view model and both handlers, plus the field names "ID" and
            // "Password", and it owns the commands exposed below.
            this.Model = new TORVATRA.Player.Model.ControlAPI.LoginModelBase(this, this.OKButton, this.CloseButton, "ID", "Password");

            this.KeyboardCommand = new Command(this.Keyboard);
        }

        #region ViewModelプロパティ

        /// <summary>
        /// ID
        /// </summary>
        public string ID
        {
            // ID and Password only pass through to the model, so bindings and the model always see
            // one value.
            get { return this.Model.ID; }
            set { this.Model.ID = value; }
        }

        /// <summary>
        /// パスワードプロパティ
        /// </summary>
        public string Password
        {
            get { return this.Model.Password; }
            set { this.Model.Password = value; }
        }

        #endregion

        #region OKボタン押下コマンド

        /// <summary>
        /// OKボタン押下
        /// </summary>
        /// <param name="sender"></param>
        protected virtual void OKButton(object sender)
        {
            try
            {
                // The success and failure callbacks go to GetWWWEnvironment, so they are reported
                // from there when execute completes normally.
                var model = new GetWWWEnvironment(this._mainViewModel, this, this._onSuccess, this._onFailed);
                model.execute();
                // Reached only if execute returns without throwing; the dialog then closes as
                // successful.
                this._loginWindowControl.DialogResult = true;
            }
            catch (Exception e)
            {
                log.Error("ログイン処理失敗", e);
                this._loginWindowControl.DialogResult = false;
                // The failure callback is optional and, on this path, always gets an empty message
                // and -1.
                if (this._onFailed != null) { this._onFailed("", -1); }
            }
        }

        /// <summary>
        /// OKボタン押下コマンド
        /// </summary>
        public Command OKButtonCommand
        {
            get { return this.Model.OKButtonCommand; }
        }

        #endregion

        #region 閉じるボタン押下コマンド

        /// <summary>
        /// 閉じるボタン押下
        /// </summary>
        /// <param name="sender"></param>
        private void CloseButton(object sender)
        {
            // Closing first sets DialogResult false, then notifies the caller, then asks
            // MainViewModel to clear the media source and stop playback.
            this._loginWindowControl.DialogResult = false;
            if (this._onFailed != null) { this._onFailed("", -1); }
            this._mainViewModel.ErrorReset();
        }

        /// <summary>
        /// 閉じるボタン押下コマンド
        /// </summary>
        public Command CloseButtonCommand
        {
            get { return this.Model.CloseButtonCommand; }
        }

        #endregion

        #region キーボードコマンド

        /// <summary>
        /// キーボード操作
        /// </summary>
        /// <param name="sender">KeyEventArgs</param>
        private void Keyboard(object sender)
        {
            // The command parameter must be KeyEventArgs; keys other than Escape are ignored.
            KeyEventArgs e = sender as KeyEventArgs;
            if (e.Key == Key.Escape)
            {
                // Escape runs the same command the close button binds to, so both follow one path.
                this.Model.CloseButtonCommand.Execute(null);
            }
        }

        /// <summary>
        /// キーボードコマンドプロパティ
        /// </summary>
        public Command KeyboardCommand { get; private set; }
        #endregion
        public LoginModelBase Model { get; private set; }
    }
}
