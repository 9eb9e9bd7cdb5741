/*
 * Builds the browser-hosted player's view model. The constructor records the browser user agent
 * and applies the startup parameters for volume, category host and playlist. It then creates the
 * media, playlist, caption and bitrate models and hooks the control's Loaded event so an autoplay
 * item is selected once the control has loaded. When playback information arrives, SetPlayInfo
 * picks a default stream through ChoiceDefaultPlayUri and runs each registered validator before
 * handing the information to the media element. Most visibility properties are fixed to Collapsed,
 * the bitrate selector and playlist button depend on startup parameters, and the login error flag
 * notifies bindings when it changes.
 */
using TORVATRA.Environment;
using TORVATRA.Error;
using TORVATRA.File;
using TORVATRA.Log;
using TORVATRA.Player.Data;
using TORVATRA.Player.Data.WWW;
using TORVATRA.Player.Settings;
using TORVATRA.Player.Setting;
using TORVATRA.Player.Silverlight.Model.ControlAPI;
using TORVATRA.Player.Silverlight.Settings;
using TORVATRA.Util;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text.RegularExpressions;
using System.Windows;
using System.Windows.Controls;

namespace TORVATRA.Player.Silverlight.ViewModel
{
    /// <summary>
    /// ブラウザ版ViewModel
    /// </summary>
    public class MainBrowserViewModel : MainViewModel
    {
        private static Logger log = new Logger(typeof(MainBrowserViewModel));
        /// <summary>
        /// Error category passed to the null-argument checks in the constructor, so their failures
        /// are tagged as view-model media processing.
        /// </summary>
        private static ErrorCodesAndType _errorType = new ErrorCodesAndType(MajorCode.ViewModel, MinorCode.ViewModel_MainBrowserViewModel, ProcessType.Media);

        #region フィールド
        private MediaModel _mediaModel = null;

        private BitrateComboBoxModel _bitrateComboBoxModel = null;

        private PlayListViewModel _playListViewModel = null;

        private CaptionListViewModel _captionListViewModel = null;

        /// <summary>
        /// Backing field for LoginErrorVisibility, set to Collapsed by the constructor.
        /// </summary>
        private Visibility _loginErrorVisibility;

        #endregion フィールド

        #region コンストラクタ

        /// <summary>
        /// コンストラクタ
        /// </summary>
        /// <param name="control"></param>
        /// <param name="webserverSettings"></param>
        /// <param name="licenseProcessSettings"></param>
        public MainBrowserViewModel(System.Windows.Controls.Control control, IWebServerSettings webserverSettings, ILicenseProcessSettings licenseProcessSettings, StartupEventArgs args)
            : base(control, webserverSettings, licenseProcessSettings)
        {
            // Only control and webserverSettings are checked, and only after the base constructor
            // has already received them; licenseProcessSettings and args are not checked here.
            if (control == null)
            {
                throw new Error.ArgumentNullAssert("control", 0, _errorType, null);
            }

            if (webserverSettings == null)
            {
                throw new Error.ArgumentNullAssert("webserverSettings", 1, _errorType, null);
            }

            // ユーザーエージェントの取得・保存（物理ファイル再生の時はブラウザで動作しないため）
            if (ServiceCode.Instance.RunTypeValue == ServiceCode.RunType.Browser)
            {
                string userAgent = null;
                // Reading the user agent can throw, and the catch puts a fixed Safari-style
                // Macintosh string in its place, so BrowserVersion is initialized whenever the
                // player runs in browser mode.
                try
                {
                    userAgent = System.Windows.Browser.HtmlPage.BrowserInformation.UserAgent;
                }
                catch (Exception)
                {
                    // 取得できない場合はMacOS版のUserAgentをもとに固定値をセット（MacOSでのアクセスを想定）
                    userAgent = "Mozilla/5.0 (Macintosh; Mac OS X unknown) AppleWebKit/unknown (KHTML, like Gecko) Version/unknown Safari/unknown";
                }
                Environment.BrowserVersion.Initialize(userAgent);
            }

            // args may be null, in which case null init parameters are passed to InitParams.
            var initParams = InitParams.getInstance(args == null ? null : args.InitParams);

            // Volumeは再生開始時に設定する
            if (initParams.Volume != -1)
            {
                // A volume of -1 means none was given; otherwise the value is treated as a
                // percentage, so 80 becomes 0.8 in the shared settings.
                EvteNorSettings.getInstance().Volume = initParams.Volume / 100d;
            }

            // A blank or missing category leaves WebAPIHost as the caller supplied it.
            if (!string.IsNullOrWhiteSpace(initParams.Category))
            {
                // スタイルシートで指定したカテゴリ名をセットする。JSの処理でカテゴリ名を動的に変更する可能性も踏まえてプロパティとして管理する。
                webserverSettings.WebAPIHost = initParams.Category;
            }

            // Each model receives this view model; the browser-specific media and playlist
            // variants are used here.
            _mediaModel = new MediaBrowserModel(this);
            _playListViewModel = new PlayListBrowserViewModel(this);
            _captionListViewModel = new CaptionListViewModel(this);


            // In the browser the playlist comes from the startup parameters rather than from local
            // files.
            Playlist = initParams.Playlist;

            _bitrateComboBoxModel = new BitrateComboBoxModel(this);

            LoginErrorVisibility = Visibility.Collapsed;

            // BitrateDisplay stays null unless the start is LiveLOD or ST48m; the constructor then
            // subscribes WindowLoaded to the control's Loaded event.
            if (initParams.IsLiveLOD || initParams.ST48m)
            {
                BitrateDisplay = new BitrateDisplayModel(this);
            }

            (control).Loaded += WindowLoaded;
        }

        /// <summary>
        /// Systemのイベントを契機に初期化する。
        /// </summary>
        private void WindowLoaded(object sender, RoutedEventArgs e)
        {
            // Passes null instead of startup parameters, as every read of InitParams after the
            // constructor in this class does.
            var initParams = InitParams.getInstance(null);

            //自動再生指定であれば、選択された動画情報をセットする
            if (initParams.AutoPlay)
            {
                // Selects the item at position FirstPlay of the startup playlist. This happens on
                // Loaded rather than in the constructor.
                SelectedPlaylistItem = initParams.Playlist.Item[initParams.FirstPlay];
            }

        }


        #endregion コンストラクタ

        #region プロパティ

        /// <summary>
        /// Returns an empty string unless a URI is selected and it is a StreamingPlayUri.
        /// </summary>
        public string DisplayBitrate
        {
            get
            {
                if ((PlayInfo != null) && (PlayInfo.SelectPlayUri != null))
                {
                    if (PlayInfo.SelectPlayUri is Data.WWW.StreamingPlayUri)
                    {
                        return ((StreamingPlayUri)PlayInfo.SelectPlayUri).DisplayBitrate;
                    }
                }
                return "";
            }
        }

        #endregion プロパティ

        #region メソッド

        /// <summary>
        /// Chooses the stream first, so validators and the media element see PlayInfo with
        /// SelectPlayUri already set.
        /// </summary>
        protected override void SetPlayInfo()
        {
            PlayInfo.SelectPlayUri = ChoiceDefaultPlayUri();
            Action play = () =>
            {
                log.Debug("動画情報設定 再生処理開始");
                this.Media.MediaElement.SetPlayInfo(this.PlayInfo);
                log.Debug("動画情報設定 再生処理完了");
            };
            // The first validator that returns false stops the media element and ends the method,
            // so play does not run now. The callback it was given can still schedule play on the
            // dispatcher later.
            foreach (var validator in PlayInfoValidators)
            {
                // The callback wraps play in Dispatcher.BeginInvoke, so a deferred start runs on
                // the UI thread.
                if (!validator(PlayInfo, () => { _control.Dispatcher.BeginInvoke(play); }))
                {
                    if (Media.MediaElement != null)
                    {
                        Media.MediaElement.Stop();
                    }
                    return;
                }
            }
            // Reached only when all validators pass; play then runs at once on the current thread.
            play();
        }

        /// <summary>
        /// 動画選択ビットレート選択プルダウンのデフォルト値を決定する。
        /// </summary>
        /// <returns></returns>
        private IPlayUri ChoiceDefaultPlayUri()
        {

            // An empty URI list cannot yield a default, so it fails with
            // InvalidOperationException.
            if (PlayInfo.PlayUris.Count == 0)
            {
                throw new InvalidOperationException("再生URIが一つもない");
            }

            // With a single URI, or with LiveLOD at any count, the first URI is used and the
            // bitrate rules below are skipped.
            if ((PlayInfo.PlayUris.Count == 1) || InitParams.getInstance(null).IsLiveLOD)
            {
                // 再生できる動画が一つの場合は、それを強制的に選択(LiveLODのみ)
                return PlayInfo.PlayUris[0];
            }

            // specifyBitrate is -1 when the URL gives no rate, 0 for "auto", and otherwise the
            // requested bitrate.
            int specifyBitrate = -1;
            var torvatraSettings = EvteNorSettings.getInstance();
            // Maps bitrate to streaming URI and skips other URI types. Dictionary.Add throws on a
            // repeated bitrate, so each StreamingPlayUri must have a distinct Bitrate.
            IDictionary<int, StreamingPlayUri> d = new System.Collections.Generic.Dictionary<int, StreamingPlayUri>();

            foreach (var pu in PlayInfo.PlayUris)
            {
                StreamingPlayUri spu = pu as StreamingPlayUri;
                if (spu != null)
                {
                    d.Add(spu.Bitrate, spu);
                }

                // Queries are parsed URI by URI until one yields a usable rate; later URIs still
                // go into the dictionary but are not parsed.
                if (specifyBitrate == -1)
                {
                    // URLパラメーターrateの所在はセッションAPI等で所定どおりの位置でなく
                    // レスポンスデータ中にも適切なフィールドが無いため
                    // 先頭の出現位置を参照し得たことによりアドレスバー入力値とするスパゲティ仕様。
                    var mediaSource = pu.Url.GetComponents(UriComponents.Query, UriFormat.Unescaped);
                    // Lowercases the unescaped query and splits it into key/value pairs, e.g.
                    // "Rate=AUTO&x=1" gives {rate: auto, x: 1}. ToDictionary throws if the same
                    // key appears twice.
                    var query = Regex.Matches(mediaSource.ToLower(), @"(?<key>[^&=]*)=(?<value>[^&]*)", RegexOptions.Singleline | RegexOptions.ExplicitCapture)
                     .OfType<Match>()
                     .ToDictionary(m => m.Groups["key"].Value, m => m.Groups["value"].Value);

                    if (query != null && query.ContainsKey("rate"))
                    {
                        if ("auto".Equals(query["rate"]))
                        {
                            specifyBitrate = 0;
                        }
                        else
                        {
                            // A value that does not parse, e.g. "rate=high", resets to -1 so the
                            // next URI's query is tried.
                            if (!int.TryParse(query["rate"], out specifyBitrate))
                            {
                                specifyBitrate = -1;
                            }
                        }
                    }
                }
            }

            // Precedence is: a URL-given rate, then 0 when the Smooth override setting is on, then
            // the last selected bitrate, then the nearest lower one, then the highest.
            if (d.ContainsKey(specifyBitrate))
            {
                log.Info("URL指定 " + specifyBitrate);
                return d[specifyBitrate];
            }

            if (torvatraSettings.IsOverrideSmoothStreaming &&
                d.ContainsKey(0))
            {
                log.Info("デフォルト指定ビットレート(Smooth可変設定) " + d[0].DisplayBitrate);
                return d[0];
            }

            if (d.ContainsKey(torvatraSettings.LastSelectedBitrate))
            {
                log.Info("デフォルト指定ビットレート(前回同一) " + d[torvatraSettings.LastSelectedBitrate].DisplayBitrate);
                return d[torvatraSettings.LastSelectedBitrate];
            }

            {
                // Nearest lower match, excluding the adaptive entry 0. With bitrates {0, 500,
                // 1000, 2000} and a last selection of 1500, the candidates are 500 and 1000, so
                // 1000 is chosen. With a last selection of 300 there is none and the highest is
                // used.
                var min = d.Where(n => n.Key < torvatraSettings.LastSelectedBitrate && n.Key != 0).OrderByDescending(n => n.Key).FirstOrDefault().Value;
                if (min != null)
                {
                    log.Info("デフォルト指定ビットレート(前回近似) " + min.DisplayBitrate);
                    return min;
                }
            }

            {
                // Highest key wins, e.g. 2000 from {0, 500, 1000, 2000}.
                var max = d.OrderByDescending(n => n.Key).FirstOrDefault().Value;
                log.Info("デフォルト指定ビットレート(最大) " + max.DisplayBitrate);
                return max;
            }

        }

        #endregion メソッド

        #region ViewModelに外部提供するプロパティ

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
        /// ビットレート選択プルダウンのClass
        /// </summary>
        public override BitrateComboBoxModel BitrateComboBox
        {
            get
            {
                return _bitrateComboBoxModel;
            }
        }

        /// <summary>
        /// Set in the constructor only for LiveLOD or ST48m starts, otherwise null.
        /// </summary>
        public BitrateDisplayModel BitrateDisplay { get; private set; }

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
        /// ビットレート選択プルダウンの表示
        /// </summary>
        public override Visibility BitrateComboBoxVisibility
        {
            get
            {
                // Shown only when the start is not ST48m, the action is not "sst", and there is
                // more than one bitrate to choose from.
                if (!InitParams.getInstance(null).ST48m && !"sst".Equals(InitParams.getInstance(null).Action) && this.BitrateComboBox.BitrateItems != null && this.BitrateComboBox.BitrateItems.Count > 1)
                {
                    return Visibility.Visible;
                }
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
                return Visibility.Collapsed;
            }
            // Assignments are ignored, so the browser player never shows the welcome window.
            set
            {
                //何もしない
            }
        }

        /// <summary>
        /// 設定ウィンドウ非表示
        /// </summary>
        public override Visibility SettingWindowVisibility
        {
            get
            {
                return Visibility.Collapsed;
            }
            set
            {
                //何もしない
            }
        }

        /// <summary>
        /// 設定ボタン非表示
        /// </summary>
        public override Visibility SettingBottunVisibility
        {
            get
            {
                return Visibility.Collapsed;
            }
        }

        /// <summary>
        /// チャプター情報表示
        /// </summary>
        public override Visibility ChapterContenerVisibility
        {
            get
            {
                return Visibility.Collapsed;
            }
        }

        /// <summary>
        /// プレイリスト表示
        /// </summary>
        public override Visibility PlaylistButtonVisibility
        {
            get
            {
                // The playlist button is hidden for sample playback and for ST48m.
                if (!InitParams.getInstance(null).IsPlaySample &&
                    !InitParams.getInstance(null).ST48m)
                {
                    return Visibility.Visible;
                }

                return Visibility.Collapsed;
            }
        }

        /// <summary>
        /// ファイル表示
        /// </summary>
        public override Visibility FileOpenButtonVisibility
        {
            get
            {
                return Visibility.Collapsed;
            }
        }

        /// <summary>
        /// ログインエラー表示
        /// </summary>
        public override Visibility LoginErrorVisibility
        {
            get { return _loginErrorVisibility; }
            // Raises PropertyChanged so bound controls update when the login error flag changes.
            set
            {
                _loginErrorVisibility = value;
                RaisePropertyChanged("LoginErrorVisibility");
            }
        }


        #endregion ViewModelに外部提供するプロパティ

        #region ViewModelに外部提供するメソッド

        #endregion ViewModelに外部提供するメソッド
    }
}
