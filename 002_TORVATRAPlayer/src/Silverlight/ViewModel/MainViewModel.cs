/*
 * Abstract base for the player's main view model. Subclasses supply the media model, list view
 * models and visibility flags, and implement SetPlayInfo. The constructor sets up the OSVersion
 * singleton, validates the control and settings, and creates the sub-models, each handed this view
 * model. Choosing a playlist item sets the title and feeds PlayInfo, either from the item or, for
 * purchased items without one, through GetPurchasedPlayInfoModel. UI work from property setters,
 * dialogs and error handling is queued on the control's Dispatcher with BeginInvoke, so it runs
 * after the setter has returned. Errors go through ShowErrorMessage and ErrorReset, which clear
 * the media source and the license PlayInfo and stop playback.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;
using System.Runtime.CompilerServices;
using System.Windows;
using System.Windows.Controls;

using TORVATRA.Common;
using TORVATRA.Environment;
using TORVATRA.Error;
using TORVATRA.Log;
using TORVATRA.Player.Data;
using TORVATRA.Player.Data.Local;
using TORVATRA.Player.Model.ControlAPI;
using TORVATRA.Player.Model.WebAPI;
using TORVATRA.Player.Setting;
using TORVATRA.Player.Silverlight;
using TORVATRA.Player.Silverlight.Model.ControlAPI;
using TORVATRA.Player.Silverlight.Model.WebAPI;
using TORVATRA.Player.Silverlight.View;
using TORVATRA.Player.Settings;
using TORVATRA.Player.SmoothStreaming;
using TORVATRA.Player.ViewModel;
using Microsoft.SilverlightMediaFramework.Core;
using Microsoft.SilverlightMediaFramework.Utilities;

namespace TORVATRA.Player.Silverlight.ViewModel
{
    /// <summary>
    /// プレイヤーメインのビューモデル
    /// このクラスから各コントローラのビューモデルを生成する
    /// 各コントローラの状態、挙動を管理するのはこのクラスの役割
    /// </summary>
    public abstract class MainViewModel : ViewModelBase, IMainViewModel
    {
        #region フィールド

        private static Logger log                                           = new Logger(typeof(MainViewModel));

        /// <summary>プレイヤーメインからタイトルを開く時に発生するエラーの型</summary>
        private static ErrorCodesAndType _errorType                         = new ErrorCodesAndType(MajorCode.OH.Core, MinorCode.PlayerSL.MainViewModel, ProcessType.SL_MainView);

        /// <summary>プレイリスト</summary>
        private IPlaylist _playlist;

        /// <summary>プレイリストウィンドウのコントローラ</summary>
        private UserControl _playListUserControl;

        /// <summary>選択されたプレイリストアイテム</summary>
        private IPlaylistItem selectedPlaylistItem_;

        /// <summary>選択された再生情報</summary>
        private IPlayInfo playInfo;

        /// <summary>情報表示ダイアログ</summary>
        private Command _showInformationDialogCommnad;

        /// <summary>
        /// Stays null until LocalPlayerInfo is set; while null the information button is collapsed
        /// and its command does nothing.
        /// </summary>
        private LocalPlayerInfo _localPlayerInfo = null;

        /// <summary>設定画面のモデル</summary>
        private SettingViewModel _settingViewModel;

        /// <summary>コントローラ</summary>
        protected internal System.Windows.Controls.Control _control;

        #endregion フィールド

        #region プロパティ

        /// <summary>
        /// メディア プレーヤーモデル
        /// </summary>
        public abstract MediaModel Media { get; }

        /// <summary>
        /// プレイリスト ビューモデル
        /// </summary>
        public abstract PlayListViewModel PlayListContext { get; }

        /// <summary>
        /// キャプション リストビューモデル
        /// </summary>
        public abstract CaptionListViewModel CaptionListContext { get; }

        /// <summary>
        /// ビットレート コンボボックスの表示切り替え。
        /// </summary>
        public abstract Visibility BitrateComboBoxVisibility { get; }

        /// <summary>
        /// ウェルカム画面の表示切り替え
        /// </summary>
        public abstract Visibility WelcomeWindowVisibility { get; set; }

        /// <summary>
        /// 設定画面の表示切り替え。
        /// </summary>
        public abstract Visibility SettingWindowVisibility { get; set; }

        /// <summary>
        /// トラック選択の表示切り替え。
        /// </summary>
        public abstract Visibility SettingBottunVisibility { get; }

        /// <summary>
        /// チャプター コンテナーの表示切り替え。
        /// </summary>
        public abstract Visibility ChapterContenerVisibility { get; }

        /// <summary>
        /// トラック ファイルを開くボタンの表示切り替え。
        /// </summary>
        public abstract Visibility FileOpenButtonVisibility { get; }

        #endregion プロパティ

        public IList<TORVATRA.Player.Data.IPlayInfo> CamList = new List<IPlayInfo>();

        #region メソッド
        /// <summary>
        /// 再生情報を設定する
        /// </summary>
        protected abstract void SetPlayInfo();

        /// <summary>
        /// コンストラクタ
        /// </summary>
        /// <param name="control">コントローラ</param>
        /// <param name="webserverSettings">サーバー関連の設定</param>
        /// <param name="licenseProcessSettings">ライセンス処理に関する設定</param>
        public MainViewModel(System.Windows.Controls.Control control, IWebServerSettings webserverSettings, ILicenseProcessSettings licenseProcessSettings)
        {
            // OSVersion is set up before the argument checks, so it is ready even when
            // construction then throws; ToPath in the extension helpers reads it.
            OSVersion.Initialize(System.Environment.OSVersion.Platform == PlatformID.MacOSX ? OSVersion.Type.mac : OSVersion.Type.WindowsNT,
                System.Environment.OSVersion.Version.Major, System.Environment.OSVersion.Version.Minor, System.Environment.OSVersion.Version.Build);

            // Index.Zero, One and Two match each argument's position in the constructor.
            if (control == null)
            {
                throw new ArgumentNullAssert("control", Index.Zero, _errorType, null);
            }

            if (webserverSettings == null)
            {
                throw new ArgumentNullAssert("webserverSettings", Index.One, _errorType, null);
            }

            if (licenseProcessSettings == null)
            {
                throw new ArgumentNullAssert("licenseProcessSettings", Index.Two, _errorType, null);
            }

            this.PlayInfoValidators = new List<ValidatePlayInfoDelegate>();

            this._control                                           = control;
            this.WebServerSettings                                  = webserverSettings;
            this.LicenseProcessSettings                             = licenseProcessSettings;

            this.MessageResource                                    = new MessageResourceViewModel();

            this.PlayListWindowLoadedCommand                        = new Command(this.PlayListWindowLoaded);

            this.ControlContenerLoadedCommand                       = new Command(this.ControlContenerLoaded);

            // Sub-models get this object while the base constructor is still running, before the
            // subclass constructor body has set up Media and the other abstract members.
            this.SeekBar                                            = new SeekBarModel(this);

            this.SeekTimeDisplay                                    = new SeekTimeDisplayModel(this);

            this.Volume                                             = new VolumeModel(this);

            this.PlayListButton                                     = new PlayListButtonModel(this);
            this.CaptionListButton                                  = new CaptionListButtonModel(this);

            this.Animation                                          = new AnimationModel(this);

            this.ChangeDisplayMode                                  = new ChangeDisplayModeModel(this);

            this.Keyboard                                           = new KeyboardModel(this);

            this.CaptionsPresenter                                  = new CaptionsPresenterViewModel(this);
            // Subscribed so that changes to the presenter's IsEmpty refresh the caption list
            // button's visibility.
            this.CaptionsPresenter.PropertyChanged                  += this.CaptionsPresenter_PropertyChanged;

            this._showInformationDialogCommnad                      = new Command(this.ShowInformationDialog);

            this._settingViewModel                                  = new SettingViewModel(this);
        }

        #region プレイリストウィンドウロード

        /// <summary>
        /// プレイリストウィンドウをロードしたとき
        /// </summary>
        /// <param name="sender"></param>
        protected virtual void PlayListWindowLoaded(object sender)
        {
            log.Debug("プレイリストウィンドウ読み込み処理");

            // The sender must be a UserControl, or the cast throws InvalidCastException.
            this._playListUserControl = (UserControl)sender;
        }

        /// <summary>
        /// プレイリストウィンドウをロードしたとき
        /// </summary>
        public Command PlayListWindowLoadedCommand { get; private set; }

        /// <summary>
        /// プレイリストで選択されたアイテム
        /// </summary>
        public IPlaylistItem SelectedPlaylistItem
        {
            get
            {
                return this.selectedPlaylistItem_;
            }

            set
            {
                // Null is stored but returns at once, with no title change and no PropertyChanged.
                this.selectedPlaylistItem_ = value;

                if (this.selectedPlaylistItem_ == null) { return; }

                this.Media.Title = this.selectedPlaylistItem_.Name;
                if (this.selectedPlaylistItem_.PlayInfo == null)
                {
                    log.Info(String.Format("プレイリストアイテム選択(再生情報なし) index={0} Name={1}", this.selectedPlaylistItem_.Index, this.selectedPlaylistItem_.Name));
                    // Matches the runtime class name exactly, so a renamed or derived item type
                    // would not take this path.
                    if (this.SelectedPlaylistItem.GetType().Name == "PurchasedPlaylistItem")
                    {
                        //再生状況取得
                        var model = new TORVATRA.Player.Silverlight.Model.GetPurchasedPlayInfoModel(this);
                        ((AbstractWebAPIModel)model).execute();
                    }
                }
                else
                {
                    log.Info(String.Format("プレイリストアイテム選択(再生情報あり) index={0} Name={1}", this.selectedPlaylistItem_.Index, this.selectedPlaylistItem_.Name));
                    // Going through the PlayInfo property runs its setter, which queues the combo
                    // box renewal and the subclass's SetPlayInfo.
                    this.PlayInfo = this.selectedPlaylistItem_.PlayInfo;
                }

                // Raised for both the with-info and without-info branches, but not for null.
                this.RaisePropertyChanged("SelectedPlaylistItem");
            }
        }

        #endregion プレイリストウィンドウロード

        #region プロパティ

        /// <summary>プレイリスト</summary>
        public virtual IPlaylist Playlist
        {
            get
            {
                return this._playlist;
            }
            set
            {
                // The value is kept even when PlayListContext is null, so a later read still
                // returns it.
                this._playlist = value;

                if (this.PlayListContext == null) { return; }

                // The lambda reads _playlist when it runs, not when it is queued, so two quick
                // sets show only the last one, and that playlist must have Item. Copying into a
                // new List gives PlayListContext a fresh instance rather than the playlist's own.
                this._control.Dispatcher.BeginInvoke(() =>
                {
                    //プレイリスト更新
                    PlayListContext.PlayList = new List<IPlaylistItem>(this._playlist.Item);
                });
            }
        }

        /// <summary>選択された再生情報</summary>
        public virtual IPlayInfo PlayInfo
        {
            get
            {
                return this.playInfo;
            }

            set
            {
                // Null clears the value without any UI work or PropertyChanged.
                playInfo = value;

                if (playInfo == null)
                {
                    return;
                }

                this._control.Dispatcher.BeginInvoke(() =>
                {
                    try
                    {
                        if (this.CamComboBox != null)   //再生リストを開いた状態でコンテンツを選択すると起こることがある
                        {
                            // The CAM combo box also raises PropertyChanged so its binding picks
                            // up the renewed contents; the bitrate box is only renewed.
                            this.CamComboBox.Renew();
                            RaisePropertyChanged("CamComboBox");
                        }

                        if (this.BitrateComboBox != null)
                        {
                            this.BitrateComboBox.Renew();
                        }

                        this.Animation.Start(-1);

                        // Subclasses do the actual loading here. A CommonError is passed to
                        // ShowErrorMessage, so its DisplayMessage is appended; other exceptions
                        // pass null.
                        this.SetPlayInfo();

                    }
                    catch (CommonError e)
                    {
                        this.ShowErrorMessage(e.Message, true, e);
                        log.Error(e.Message, e);
                    }
                    catch (Exception e)
                    {
                        this.ShowErrorMessage(e.Message, true, null);
                        log.Error(e.Message, e);
                    }

                    // Raised even after an error, so bindings always reread PlayInfo after each
                    // attempt.
                    this.RaisePropertyChanged("PlayInfo");
                });
            }
        }

        /// <summary>
        /// 動画再生URL取得からやり直し
        /// </summary>
        public void RetrySetPlayInfo()
        {
            // Retries skip the combo box renewal and SetPlayInfo, handing the current PlayInfo
            // straight to the media element.
            this._control.Dispatcher.BeginInvoke(() =>
            {
                this.Animation.Start(-1);
                this.MediaElement.SetPlayInfo(this.PlayInfo);
                this.RaisePropertyChanged("PlayInfo");
            });
        }

        /// <summary>
        /// プレイリストの状態記録の為に、
        /// 再生情報設定を行う前にチェックを行いたい場合はここにデリゲートを追加してください。
        /// </summary>
        public IList<ValidatePlayInfoDelegate> PlayInfoValidators { get; private set; }

        /// <summary>
        /// 情報表示ボタン表示
        /// </summary>
        public virtual void ShowInformationWindow(LocalPlayerInfo info)
        {
            this._control.Dispatcher.BeginInvoke(() =>
            {
                // The window is built and shown on the dispatcher, so callers on other threads can
                // use this method.
                InformationWindow informationWindow = new InformationWindow(info);
                informationWindow.Show();
            });
        }

        /// <summary>
        /// 情報表示ボタンを押下した際の処理
        /// </summary>
        /// <param name="sender"></param>
        private void ShowInformationDialog(object sender)
        {
            // Without player info the button command has no effect.
            if (_localPlayerInfo != null)
            {
                this.ShowInformationWindow(_localPlayerInfo);
            }
        }

        /// <summary>
        /// 情報表示ボタン押下コマンド
        /// </summary>
        public virtual Command ShowInformationDialogCommnad
        {
            get { return this._showInformationDialogCommnad; }
        }

        /// <summary>
        /// プレイヤー情報
        /// </summary>
        public LocalPlayerInfo LocalPlayerInfo
        {
            get
            {
                return _localPlayerInfo;
            }
            set
            {
                this._localPlayerInfo = value;
                // InformationButtonVisibility depends on this value, so bindings are told to
                // reread it; the queued notice means the button updates after this setter returns.
                this._control.Dispatcher.BeginInvoke(() =>
                {
                    this.RaisePropertyChanged("InformationButtonVisibility");
                });
            }
        }

        /// <summary> MediaLoadedコマンド </summary>
        public Command MediaLoadedCommand { get { return Media.MediaLoadedCommand; } }

        /// <summary> 再生コマンド </summary>
        public Command PlayCommand { get { return Media.PlayCommand; } }

        /// <summary> 一時停止コマンド </summary>
        public Command PauseCommand { get { return Media.PauseCommand; } }

        /// <summary> MediaOpendコマンド </summary>
        public Command MediaOpenedCommand { get { return Media.MediaOpenedCommand; } }

        /// <summary> MediaEndedコマンド </summary>
        public Command MediaEndedCommand { get { return Media.MediaEndedCommand; } }

        /// <summary> CurrentStateChangedコマンド </summary>
        public Command CurrentStateChangedCommand { get { return Media.CurrentStateChangedCommand; } }

        /// <summary> Play|Pause ボタン 循環表示制御ロードコマンド </summary>
        public Command PlayPauseButtonLoadedCommand { get { return Media.PlayPauseButtonLoadedCommand; } }

        /// <summary> PlayPause　再生コマンド実行可能か</summary>
        public bool PlayPauseButtonEnabled { get { return (this.Media.MediaElement != null && (this.Media.MediaElement.IsPlaying || this.Media.MediaElement.IsPaused)) || !this.Media.isAllNotPlay(); } }

        /// <summary> 現在の再生方法の表示 </summary>
        public String Title { get { return Media.Title; } }
        #endregion
        /// <summary> 現在の再生時間 </summary>
        public String CurrentTime { get { return Media.CurrentTime; } }

        /// <summary> トータル再生時間 </summary>
        public String TotalTime { get { return Media.TotalTime; } }

        /// <summary> シークバー移動 </summary>
        public double PositionValue { get { return Media.PositionValue; } set { Media.PositionValue = value; } }

        /// <summary> シークバー最大値 </summary>
        // 再生終了後に最後のシークバー位置が戻らないように、ここはmediaの直接参照をする。
        public double PositionMaximun { get { return Media.PositionMaximun; } }

        /// <summary>
        /// メディアエレメント
        /// </summary>
        public IMediaElementManager MediaElement { get { return Media.MediaElement; } }

        /// <summary>
        /// ウェルカム画面のモデル
        /// </summary>
        public virtual WelcomeViewModel WelcomeContext
        {
            // Base returns null; subclasses that show these parts override the getter.
            get { return null; }
        }

        /// <summary>
        /// ファイル選択画面のモデル
        /// </summary>
        public virtual OpenFileModel OpenFile
        {
            get { return null; }
        }

        /// <summary>
        /// 設定ボタンのモデル
        /// </summary>
        public virtual SettingButtonModel SettingButton
        {
            get { return null; }
        }

        /// <summary>
        /// 設定画面のモデル
        /// </summary>
        public virtual SettingViewModel SettingContext
        {
            get { return this._settingViewModel; }
        }

        /// <summary>
        /// チャプター
        /// </summary>
        public virtual ChapterModel Chapter
        {
            get { return null; }
        }

        /// <summary>
        /// ビットレートのモデル
        /// </summary>
        public virtual BitrateComboBoxModel BitrateComboBox
        {
            get { return null; }
        }

        /// <summary>
        /// 再生リストアイテム内のCAMのモデル
        /// </summary>
        public virtual CamComboBoxModel CamComboBox
        {
            get { return null; }
        }

        /// <summary>
        /// 選択中のCAMの表示名
        /// </summary>
        public virtual string DisplayCam
        {
            // Dereferences CamComboBox, which is null in this base class, so a subclass must
            // override one of the two.
            get { return this.CamComboBox.DisplaySelectedName; }
        }

        /// <summary>
        /// 表示メッセージ返還リソース
        /// </summary>
        public MessageResourceViewModel MessageResource { get; private set; }

        /// <summary>
        /// シークバーのモデル
        /// </summary>
        public SeekBarModel SeekBar { get; private set; }

        /// <summary>
        /// 字幕表示のモデル
        /// </summary>
        public CaptionsPresenterViewModel CaptionsPresenter { get; private set; }

        /// <summary>
        /// ボリュームのモデル
        /// </summary>
        public VolumeModel Volume { get; private set; }

        /// <summary>
        /// プレイリストのモデル
        /// </summary>
        public PlayListButtonModel PlayListButton { get; private set; }

        /// <summary>
        /// 字幕一覧のモデル
        /// </summary>
        public CaptionListButtonModel CaptionListButton { get; private set; }

        /// <summary>
        /// アニメーションモデル
        /// </summary>
        public AnimationModel Animation { get; private set; }

        /// <summary>
        /// 時間表示モデル
        /// </summary>
        public SeekTimeDisplayModel SeekTimeDisplay { get; private set; }

        /// <summary>
        /// 画面表示サイズ調整ボタンモデル
        /// </summary>
        public ChangeDisplayModeModel ChangeDisplayMode { get; protected set; }

        /// <summary>
        /// キーボードモデル
        /// </summary>
        public KeyboardModel Keyboard { get; private set; }

        /// <summary>
        /// 透かし画像表示位置
        /// </summary>
        public Thickness WatermarkMargin { get; set; }

        /// <summary>
        /// ログイン失敗エラー表示関係
        /// </summary>
        /// <returns></returns>
        public virtual Visibility LoginErrorVisibility
        {
            // The getter is always Collapsed and the setter drops the value, so the ErrorReset
            // assignment only matters in overriding subclasses.
            get { return Visibility.Collapsed; }
            set { }
        }

        /// <summary>
        /// プレイリスト ボタン表示関係
        /// </summary>
        public virtual Visibility PlaylistButtonVisibility { get { return Visibility.Visible; } }

        /// <summary>
        /// ローカル読み込みエラー表示関係
        /// </summary>
        /// <returns></returns>
        public virtual Visibility LocalReadErrorVisibility
        {
            get { return Visibility.Collapsed; }
            set { }
        }

        /// <summary>
        /// 情報表示ボタン表示関係
        /// </summary>
        /// <returns></returns>
        public virtual Visibility InformationButtonVisibility
        {
            get
            {
                if(LocalPlayerInfo != null)
                {
                    return Visibility.Visible;
                }

                return Visibility.Collapsed;
            }
        }

        /// <summary>
        /// CaptionsPresenterのプロパティの変更をハンドルします。
        /// </summary>
        /// <param name="sender">CaptionsPresenter</param>
        /// <param name="e">プロパティの変更情報</param>
        private void CaptionsPresenter_PropertyChanged(object sender, PropertyChangedEventArgs e)
        {
            // Only IsEmpty is handled; other presenter changes are ignored here.
            switch (e.PropertyName)
            {
                case "IsEmpty":
                {
                    this.RaisePropertyChanged("CaptionListButtonVisibility");
                    break;
                }
            }
        }

        /// <summary>
        /// CaptionList ボタン表示関係
        /// </summary>
        /// <returns></returns>
        public virtual Visibility CaptionListButtonVisibility
        {
            // Shown only while the captions presenter reports that it is not empty.
            get { return !this.CaptionsPresenter.IsEmpty ? Visibility.Visible : Visibility.Collapsed; }
        }

        /// <summary>
        /// ControlContenerをロードして際の処理
        /// </summary>
        /// <param name="sender"></param>
        private void ControlContenerLoaded(object sender)
        {
            // The sender must be a Grid; PropertyChanged lets bindings that were evaluated before
            // the load pick up the new value.
            this.ControlContener = (Grid)sender;
            this.RaisePropertyChanged("ControlContener");
        }

        /// <summary>
        /// ControlContener プロパティ
        /// </summary>
        public Grid ControlContener { get; private set; }

        /// <summary>
        /// ControlContenerロードコマンド
        /// </summary>
        public Command ControlContenerLoadedCommand { get; private set; }

        /// <summary>
        /// サーバー関連の設定プロパティ
        /// </summary>
        public IWebServerSettings WebServerSettings { get; private set; }

        /// <summary>
        /// ライセンス処理に関する設定プロパティ
        /// </summary>
        public ILicenseProcessSettings LicenseProcessSettings { get; private set; }

        #endregion メソッド

        #region 共通処理

        /// <summary>
        /// 再生対象を取得する。
		/// 次へ再生ボタンを押されたら前回と同じものを再生する。
        /// 再生対象はプレイリストから情報を取得する。
        /// </summary>
        /// <returns>次へ再生ボタンを押されたら前回と同じものを再生する。</returns>
        public IPlaylistItem GetPlayableBeforeNow()
        {
            // Without a playlist view model there is nothing to play, so both lookups return null.
            if (this.PlayListContext != null) return this.PlayListContext.GetPlayableBeforeNow();
            return null;
        }

        /// <summary>
        /// 再生対象を取得する。
        /// プレイリストから情報を取得する。
        /// </summary>
        /// <returns>プレイリストから情報を取得する。</returns>
        public IPlaylistItem GetPlayableAfterNow()
        {
            if (this.PlayListContext != null) return this.PlayListContext.GetPlayableAfterNow();
            return null;
        }

        /// <summary>
        /// エラーメッセージを表示する。
        /// </summary>
        /// <param name="message"></param>
        /// <param name="isErrorReset"></param>
        /// <param name="e"></param>
        public virtual void ShowErrorMessage(String message, Boolean isErrorReset = true, CommonError e = null)
        {
            this._control.Dispatcher.BeginInvoke(() =>
            {
                // A null, empty or whitespace message shows and logs nothing.
                if (!string.IsNullOrWhiteSpace(message))
                {
                    log.Error("エラーメッセージ表示", e);
                    // For message "Load failed" and a CommonError whose DisplayMessage is "X", the
                    // box shows "Load failed" and "X" on two lines.
                    message += (e == null ? "" : "\n" + e.DisplayMessage);
                    MessageBox.Show(message);
                }
            });

            // The reset is requested whether or not a message was shown, and its own work is
            // queued after the message box request.
            if (isErrorReset)
            {
                this.ErrorReset();
            }
        }

        /// <summary>
        /// エラー発生時のリセット処理
        /// </summary>
        public virtual void ErrorReset()
        {
            this._control.Dispatcher.BeginInvoke(() => {
                // The media element may not exist yet, so the source is cleared only if present.
                if (this.MediaElement != null) { this.MediaElement.ClearSource(); }
                // This clears the license settings' copy of the PlayInfo, not this view model's
                // PlayInfo.
                this.LicenseProcessSettings.PlayInfo = null;
                this.LocalReadErrorVisibility = Visibility.Collapsed;
                this.LoginErrorVisibility = Visibility.Collapsed;

                //再生停止してストリーミング状態での再生ボタンの有効化判定を行う
                this.Media.Stop(null);
            });
        }
        #endregion 共通処理
    }
}
