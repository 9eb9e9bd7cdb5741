/*
 * Provides the abstract base view model for playing local files. The constructor checks its
 * arguments and builds a LocalPlaylist from the folder path settings. It then creates the media,
 * welcome, file-open, setting, chapter, playlist and caption models and publishes the playlist to
 * the playlist and welcome views through the dispatcher. SetPlayInfo hides the welcome window,
 * plays the first URI, and runs the registered validators first. ErrorReset restores the welcome
 * window on the UI thread after the base reset, and subclasses supply ShowLoginWindow.
 */
using TORVATRA.Error;
using TORVATRA.File;
using TORVATRA.Log;
using TORVATRA.Player.Data;
using TORVATRA.Player.Data.Local;
using TORVATRA.Player.Settings;
using TORVATRA.Player.Setting;
using TORVATRA.Player.Silverlight.Model.ControlAPI;
using TORVATRA.Player.Silverlight.Settings;
using TORVATRA.Util;
using System;
using System.Windows;
using System.Windows.Controls;

namespace TORVATRA.Player.Silverlight.ViewModel
{
    /// <summary>
    /// ローカル再生版ViewModel
    /// </summary>
    public abstract class MainLocalViewModel : MainViewModel
    {
        private static Logger log = new Logger(typeof(MainBrowserViewModel));
        private static ErrorCodesAndType _errorType = new ErrorCodesAndType(MajorCode.ViewModel, MinorCode.ViewModel_MainLocalViewModel, ProcessType.Media);

        #region フィールド
        /// <summary>
        /// Backing field for Playlist, whose setter also pushes the items to the playlist and
        /// welcome views.
        /// </summary>
        private IPlaylist _playlist;

        private MediaModel _mediaModel = null;

        private WelcomeViewModel _welcomeViewModel = null;

        private OpenFileModel _openFileModel = null;

        private SettingButtonModel _settingButtonModel = null;

        private ChapterModel _chapterModel = null;

        private PlayListViewModel _playListViewModel = null;

        private CaptionListViewModel _captionListViewModel = null;

        /// <summary>
        /// Not set in the constructor, so it starts at the enum default, Visibility.Visible, and
        /// the welcome window shows until playback begins.
        /// </summary>
        private Visibility _welcomeWindowVisibility;

        private Visibility _settingWindowsVisibility;

        private Visibility _localReadErrorVisibility;

        #endregion フィールド

        #region コンストラクタ

        /// <summary>
        /// コンストラクタ
        /// </summary>
        /// <param name="control"></param>
        /// <param name="webserverSettings"></param>
        /// <param name="licenseProcessSettings"></param>
        public MainLocalViewModel(System.Windows.Controls.Control control,
                                  IWebServerSettings webserverSettings,
                                  ILicenseProcessSettings licenseProcessSettings,
                                  ILocalFolderPathSettings localFolderPathSettings)
            : base(control, webserverSettings, licenseProcessSettings)
        {
            #region 引数チェック
            if (control == null)
            {
                throw new Error.ArgumentNullAssert("control", 0, _errorType, null);
            }

            if (webserverSettings == null)
            {
                throw new Error.ArgumentNullAssert("webserverSettings", 1, _errorType, null);
            }
            if (localFolderPathSettings == null)
            {
                throw new Error.ArgumentNullAssert("localFolderPathSettings", 2, _errorType, null);
            }
            #endregion 引数チェック

            // Stored before LocalPlaylist is built, because the playlist and chapter paths are
            // read from it.
            LocalFolderPathSettings = localFolderPathSettings;

            LocalPlaylist = new LocalPlaylist(new LocalFile(), LocalFolderPathSettings.Playlist, LocalFolderPathSettings.Chapter);

            _mediaModel = new MediaLocalModel(this);

            _welcomeViewModel = new WelcomeViewModel(this);

            _openFileModel = new OpenFileModel(this);

            _settingButtonModel = new SettingButtonModel(this);

            _chapterModel = new ChapterModel(this);

            // The playlist and welcome models are created before Playlist is assigned, so the
            // setter's PlayListContext check passes and the deferred action finds WelcomeContext
            // set.
            _playListViewModel = new PlayListViewModel(this);

            _captionListViewModel = new CaptionListViewModel(this);

            // Goes through the overriding setter, which schedules the copy of the items into both
            // views.
            Playlist = LocalPlaylist;

            SettingWindowVisibility = Visibility.Collapsed;

            LocalReadErrorVisibility = Visibility.Collapsed;

            // PlayListに表示するデータを作成・取得しておく
            if (EvteNorSettings.getInstance().IsUseLocalPlayList)
            {
                // Builds the playlist data only when the settings enable the local playlist;
                // otherwise it is left unbuilt here.
                LocalPlaylist.MakePlaylist();
            }
        }

        #endregion コンストラクタ

        #region メソッド

        protected override void SetPlayInfo()
        {
            // Hides the welcome window before validation, so it stays hidden even if a validator
            // rejects playback.
            WelcomeWindowVisibility = Visibility.Collapsed;
            // Local playback has no bitrate choice, so the first URI is always selected.
            PlayInfo.SelectPlayUri = PlayInfo.PlayUris[0];
            Action play = () =>
            {
                log.Debug("動画情報設定 再生処理開始");
                this.Media.MediaElement.SetPlayInfo(this.PlayInfo);
                log.Debug("動画情報設定 再生処理完了");
            };
            foreach (var validator in PlayInfoValidators)
            {
                // As in the browser version, a failing validator stops the media and returns. The
                // callback it receives can schedule play on the UI thread later.
                if (!validator(PlayInfo, () => { _control.Dispatcher.BeginInvoke(play); }))
                {
                    // 再生用validatorの失敗
                    if (Media.MediaElement != null)
                    {
                        Media.MediaElement.Stop();
                    }
                    return;
                }
            }
            play();
        }

        #endregion メソッド

        #region ViewModelに外部提供するプロパティ

        /// <summary>
        /// ログインウィンドウを表示する。
        /// </summary>
        /// <param name="sender">呼び出し元</param>
        /// <param name="onSuccess">認証成功時の動作</param>
        /// <param name="onFailed">認証失敗時の動作</param>
        public abstract void ShowLoginWindow(
            object sender = null,
            Action<LicenseInfo> onSuccess = null,
            Action<string, int> onFailed = null);

        /// <summary>
        /// Replaces the playlist and republishes its items to the playlist and welcome views.
        /// </summary>
        public override IPlaylist Playlist
        {
            get
            {
                return _playlist;
            }
            set
            {
                _playlist = value;
                if (PlayListContext != null)
                {
                    // BeginInvoke defers the copy, so Item is read when the dispatcher runs the
                    // action, not at assignment.
                    _control.Dispatcher.BeginInvoke(
                    () =>
                    {
                        PlayListContext.PlayList = _playlist.Item;
                        WelcomeContext.PlayList = _playlist.Item;
                    }
                   );
                }
            }
        }

        /// <summary>
        /// Runs the base reset first, then restores the local UI state on the UI thread.
        /// </summary>
        public override void ErrorReset()
        {
            base.ErrorReset();
            // Stopping the animation and showing the welcome window again lets a playlist choice
            // resume after an error message was shown.
            _control.Dispatcher.BeginInvoke(() =>
                                            {
                                                // アニメーションを停止する
                                                // Assumes Animation is not null when this runs.
                                                Animation.Stop();

                                                //エラーテロップ表示中でも、プレイリスト選択したら、状態を復活させる
                                                WelcomeWindowVisibility = Visibility.Visible;
                                            }
            );
        }

        /// <summary>
        /// メディア表示用のClass
        /// </summary>
        public override MediaModel Media
        {
            get
            {
                return _mediaModel;
            }
        }


        /// <summary>
        /// WelcomeWindowのViewModel
        /// </summary>
        public override WelcomeViewModel WelcomeContext
        {
            get
            {
                return _welcomeViewModel;
            }
        }

        /// <summary>
        /// ファイルオープンのClass
        /// </summary>
        public override OpenFileModel OpenFile
        {
            get
            {
                return _openFileModel;
            }
        }

        /// <summary>
        /// 設定ウィンドウ表示ボタンのClass
        /// </summary>
        public override SettingButtonModel SettingButton
        {
            get
            {
                return _settingButtonModel;
            }
        }

        /// <summary>
        /// チャプター表示のClass
        /// </summary>
        public override ChapterModel Chapter
        {
            get
            {
                return _chapterModel;
            }
        }

        /// <summary>
        /// ローカル再生用プレイリストのModel
        /// </summary>
        public LocalPlaylist LocalPlaylist { get; private set; }

        /// <summary>
        /// プレイリストのViewModel
        /// </summary>
        public override PlayListViewModel PlayListContext
        {
            get
            {
                return _playListViewModel;
            }
        }

        /// <summary>
        /// キャプションのViewModel
        /// </summary>
        public override CaptionListViewModel CaptionListContext
        {
            get
            {
                return _captionListViewModel;
            }
        }

        /// <summary>
        /// ビットレート選択プルダウンの非表示
        /// </summary>
        public override Visibility BitrateComboBoxVisibility
        {
            get
            {
                // Local files have no bitrate selection, so the selector stays hidden.
                return Visibility.Collapsed;
            }
        }

        /// <summary>
        /// 動作確認WelcomeWindow表示
        /// </summary>
        public override Visibility WelcomeWindowVisibility
        {
            get
            {
                return _welcomeWindowVisibility;
            }
            // Raises PropertyChanged so the bound welcome window shows or hides.
            set
            {
                _welcomeWindowVisibility = value;
                RaisePropertyChanged("WelcomeWindowVisibility");
            }
        }

        /// <summary>
        /// 設定ウィンドウ表示
        /// </summary>
        public override Visibility SettingWindowVisibility
        {
            get
            {
                return _settingWindowsVisibility;
            }
            // Starts Collapsed from the constructor and notifies bindings on change.
            set
            {
                _settingWindowsVisibility = value;
                RaisePropertyChanged("SettingWindowVisibility");
            }
        }

        /// <summary>
        /// 設定ボタン表示
        /// </summary>
        public override Visibility SettingBottunVisibility
        {
            // Unlike the browser player, local playback always shows the setting button, the
            // chapter panel and the file-open button.
            get
            {
                return Visibility.Visible;
            }
        }

        /// <summary>
        /// チャプター情報表示
        /// </summary>
        public override Visibility ChapterContenerVisibility
        {
            get
            {
                return Visibility.Visible;
            }
        }

        public override Visibility FileOpenButtonVisibility
        {
            get
            {
                return Visibility.Visible;
            }
        }

        public override Visibility LocalReadErrorVisibility
        {
            get { return _localReadErrorVisibility; }
            // Starts Collapsed from the constructor and raises PropertyChanged when changed.
            set
            {
                _localReadErrorVisibility = value;
                RaisePropertyChanged("LocalReadErrorVisibility");
            }
        }

        /// <summary>
        /// Set once in the constructor and never null afterwards, since null is rejected there.
        /// </summary>
        public ILocalFolderPathSettings LocalFolderPathSettings { get; private set; }
        #endregion ViewModelに外部提供するプロパティ

        #region ViewModelに外部提供するメソッド

        #endregion ViewModelに外部提供するメソッド
    }
}
