/*
 * Drives a message dialog. When its main StackPanel loads, the panel is filled from
 * LocalPlayerInfo.Contents: strings become wrapped text blocks and Uris become links that open in
 * a new window. The OK command then either closes the application's main window, when an update is
 * mandatory, or just closes the dialog. Both the player info and the ChildWindow must be given to
 * the constructor, because both handlers use them.
 */
using System;
using System.Windows.Controls;
using System.Windows.Interactivity;

using TORVATRA.Common;
using TORVATRA.Error;
using TORVATRA.Log;
using TORVATRA.Player.Data.Local;
using System.Windows;

namespace TORVATRA.Player.Silverlight.ViewModel
{
    /// <summary>
    /// メッセージ表示画面で使用するViewModel
    /// </summary>
    public class InformationViewModel
    {
        /// <summary>主とするログ出力オブジェクト</summary>
        private static Logger log = new Logger(typeof(InformationViewModel));

        /// <summary>ラップを開く時に発生するエラーの型</summary>
        private static ErrorCodesAndType _errorType = new ErrorCodesAndType(MajorCode.OH.Core, MinorCode.PlayerSL.InformationViewModel, ProcessType.SL_Information);

        /// <summary>メインパネルをロードした際に呼ばれるコマンド</summary>
        Command _mainPanelLoadedCommand;

        /// <summary>OKボタン押下時に呼ばれるコマンド</summary>
        Command _okButtonCommand;

        /// <summary>ローカルで管理するプレイヤー情報</summary>
        LocalPlayerInfo _localPlayerInfo;

        /// <summary>情報表示ダイアログ本体</summary>
        ChildWindow _informationWindowControl;

        /// <summary>メインパネル</summary>
        StackPanel _mainPanel;

        /// <summary>コンストラクタ</summary>
        public InformationViewModel(LocalPlayerInfo localPlayerInfo, ChildWindow informationWindowControl)
        {
            // Both arguments are required; a null throws ArgumentNullAssert tagged with this
            // class's error type before any field is set.
            if (localPlayerInfo == null)
            {
                throw new ArgumentNullAssert("localPlayerInfo", Index.Zero, _errorType, null);
            }

            if (informationWindowControl == null)
            {
                throw new ArgumentNullAssert("informationWindowControl", Index.Zero, _errorType, null);
            }

            this._localPlayerInfo     = localPlayerInfo;
            this._informationWindowControl = informationWindowControl;

            // The commands wrap private handlers, so views reach them only through the
            // MainPanelLoadedCommand and OKButtonCommand properties.
            this._mainPanelLoadedCommand = new Command(this.MainPanelLoaded);
            this._okButtonCommand        = new Command(this.OKButton);
        }

        /// <summary>
        /// メインパネルをロードした際に呼ばれる
        /// </summary>
        /// <param name="sender"></param>
        private void MainPanelLoaded(object sender)
        {
            // The command parameter must be the StackPanel itself; any other sender makes the cast
            // give null and the method adds nothing.
            _mainPanel = sender as StackPanel;

            if (_mainPanel == null) { return; }

            // Items are added in Contents order. Objects that are neither string nor Uri are
            // skipped. Existing children are not cleared, so each run appends to the panel.
            foreach (object obj in _localPlayerInfo.Contents)
            {
                if (obj is string)
                {
                    TextBlock contentText = new TextBlock();
                    contentText.Text = (string)obj;
                    contentText.FontSize = 14;
                    contentText.Margin = new Thickness(0, 0, 0, 10);
                    contentText.TextWrapping = TextWrapping.Wrap;

                    _mainPanel.Children.Add(contentText);
                }
                else if (obj is Uri)
                {
                    HyperlinkButton hyperlinkButton = new HyperlinkButton();
                    hyperlinkButton.NavigateUri = (obj as Uri);
                    // The link text is the Uri exactly as it was written, not a normalized form.
                    hyperlinkButton.Content = (obj as Uri).OriginalString;
                    // "_blank" makes the HyperlinkButton open the address in a new browser window
                    // rather than replacing the player.
                    hyperlinkButton.TargetName = "_blank";
                    hyperlinkButton.FontSize = 13;
                    hyperlinkButton.Margin = new Thickness(0, 0, 0, 10);

                    _mainPanel.Children.Add(hyperlinkButton);
                }
            }
        }

        /// <summary>
        /// メインパネルをロードした際に呼ばれるコマンド
        /// </summary>
        public Command MainPanelLoadedCommand
        {
            get { return this._mainPanelLoadedCommand; }
        }

        /// <summary>
        /// OKボタン押下時の処理
        /// </summary>
        /// <param name="sender"></param>
        protected virtual void OKButton(object sender)
        {
            // A mandatory update ends the whole application instead of returning to the player.
            if(this._localPlayerInfo.updateMust)
            {
                Application.Current.MainWindow.Close();
            }
            else
            {
                // Setting DialogResult closes the ChildWindow and reports true to whoever opened
                // it.
                this._informationWindowControl.DialogResult = true;
            }
        }

        /// <summary>
        /// OKボタン押下時に呼ばれるコマンド
        /// </summary>
        public Command OKButtonCommand
        {
            get { return this._okButtonCommand; }
        }
    }
}
