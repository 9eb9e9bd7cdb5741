/*
 * Shows WebVTT captions over a Smooth Streaming player and keeps one parsed track per language
 * code in _tracks. Once the main view model publishes its control container, Initialize finds the
 * CaptionsPresenter and media element in the visual tree and registers ValidatePlayInfo as a
 * play-info validator. For purchased streams the language list and each track come from the web
 * API. For local files a content ID and hash read from the ASF file select an encrypted on-disk
 * cache, which is either loaded or replaced after a license login and fresh downloads. Choosing a
 * language rebuilds one caption region from the _style template, and each PositionValue change
 * pushes the playback time to the presenter.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Media;
using TORVATRA.Common;
using TORVATRA.Error;
using TORVATRA.Log;
using TORVATRA.Player.AdvancedSystemFormat;
using TORVATRA.Player.Data;
using TORVATRA.Player.Data.Local;
using TORVATRA.Player.Data.WWW;
using TORVATRA.Player.Silverlight.Model.WebAPI;
using TORVATRA.Player.Silverlight.Settings;
using Microsoft.SilverlightMediaFramework.Core.Accessibility.Captions;
using Microsoft.SilverlightMediaFramework.Core.Accessibility.Controls;
using Microsoft.SilverlightMediaFramework.Utilities.Extensions;
using Microsoft.Web.Media.SmoothStreaming;

namespace TORVATRA.Player.Silverlight.ViewModel
{
    /// <summary>
    /// View model behind the caption overlay; it owns the caption style and the language tracks,
    /// and it drives the presenter found in the player's visual tree.
    /// </summary>
    public class CaptionsPresenterViewModel : ViewModelBase
    {
        #region データメンバ

        private static Logger log = new Logger(typeof(CaptionsPresenterViewModel));

        /// <summary>
        /// Error descriptor passed to every argument assertion thrown from this class.
        /// </summary>
        private static ErrorCodesAndType _errorType = new ErrorCodesAndType(
            MajorCode.Error_Api, MinorCode.GETLICENSEUID_SUBTITLES_FAILED, ProcessType.Gui_GetLicenseUIDModel);

        /// <summary>
        /// Language code currently chosen. It is restored from settings in the constructor, so it
        /// can name a language the current content lacks until PrepareTracks or
        /// LoadOfflineSubtitles replaces it.
        /// </summary>
        private string _selectedLanguage;
        /// <summary>
        /// Memo from file path to the (content ID, hash) pair read from that file. A failed parse
        /// is stored as (null, null), so the file is not opened again.
        /// </summary>
        private Dictionary<string, Tuple<string, string>> _wmv;

        /// <summary>
        /// Language code mapped to its parsed cues. A null value marks a language that has been
        /// announced but not yet loaded.
        /// </summary>
        private Dictionary<string, IList<CaptionItem>> _tracks;

        /// <summary>
        /// Style template. SetCaptionItems copies its values into each region and element it
        /// builds, so the property setters below only show on screen after the next rebuild.
        /// </summary>
        private TimedTextStyle _style;

        private MainViewModel _mainViewModel;
        private CaptionsPresenter _presenter;
        private SmoothStreamingMediaElement _mediaElement;

        #endregion


        #region プロパティ

        /// <summary>
        /// True only after Initialize has found a CaptionsPresenter; the position updates and the
        /// validator depend on this.
        /// </summary>
        public bool IsInitialized { get { return _presenter != null; } }

        public bool IsEmpty { get { return _tracks.Count == 0; } }

        /// <summary>
        /// The code at UI language index 0 can always be selected, even with no track for it.
        /// Selecting it sets an empty caption region.
        /// </summary>
        public bool IsSelectableLanguage(string type)
        {
            return (type != null) && (_tracks.ContainsKey(type) || (type == _mainViewModel.MessageResource.getUILangageCode(0)));
        }

        /// <summary>
        /// Walks the UI language entries from index 1 until the first empty code or type, and
        /// yields only codes that have a track, in resource order. The index 0 entry is always
        /// appended last. Example: entries 1=en, 2=ja, 3 empty, with only ja in _tracks, yields ja
        /// and then the index 0 entry.
        /// </summary>
        public IEnumerable<KeyValuePair<string, string>> Languages
        {
            get
            {
                var res  = _mainViewModel.MessageResource;

                for (int no = 1; ; ++no)
                {
                    var code = res.getUILangageCode(no);
                    var type = res.getUILangageType(no);
                    if (string.IsNullOrEmpty(code) || string.IsNullOrEmpty(type))
                        break;
                    if (_tracks.ContainsKey(code))
                        yield return new KeyValuePair<string, string>(code, type);
                }
                yield return new KeyValuePair<string, string>(res.getUILangageCode(0), res.getUILangageType(0));
            }
        }

        public string SelectedLanguage
        {
            get { return _selectedLanguage; }
            set
            {
                // Null is ignored without error, so binding cannot clear the selection.
                if (value == null)
                    return;
                // Any code that is neither a known track nor the index 0 code throws an OutOfRange
                // assertion.
                if (!IsSelectableLanguage(value))
                    throw new ArgumentAssert("SelectedLanguage", 0, _errorType, CommonType.OutOfRange);

                if (_selectedLanguage != value)
                {
                    _selectedLanguage = value;
                    
                    // A language whose entry is still null, or the index 0 code, produces an empty
                    // caption region.
                    SetCaptionItems(_tracks.ContainsKey(value) ? _tracks[value] : null);
                    RaisePropertyChanged("SelectedLanguage");

                    // Stored in settings so the constructor restores it next time.
                    EvteNorSettings.getInstance().SelectedCaptionLanguage = value;
                }
            }
        }

        /// <summary>
        /// Fallback choice used by PrepareTracks and LoadOfflineSubtitles when the current
        /// selection is not selectable.
        /// </summary>
        public string DefaultLanguage { get { return "en"; } }

        public string FontFamily
        {
            get { return _style.FontFamily.Source; }
            set { _style.FontFamily = new FontFamily(value); }
        }

        public double FontSize
        {
            // The value is a fraction of the region, because the constructor sets a Percentage
            // unit; 0.04 means 4%.
            get { return _style.FontSize.Value; }
            set { _style.FontSize.Value = value; }
        }

        public Color TextColor
        {
            get { return _style.Color; }
            set { _style.Color = value; }
        }

        public Color OutlineColor
        {
            get { return _style.OutlineColor; }
            set { _style.OutlineColor = value; }
        }

        public TextWrapping TextWrapping
        {
            get { return _style.WrapOption; }
            set { _style.WrapOption = value; }
        }

        public double MarginLeft
        {
            get { return _style.Origin.Left.Value; }
            // Keeps the region centred by reserving the same margin on both sides. The default
            // 0.015 gives a width of 1 - 0.03 = 0.97, and a value of 0.1 would give 0.8.
            set { _style.Origin.Left.Value = value; _style.Extent.Width.Value = 1 - value * 2; }
        }

        /// <summary>
        /// Bottom padding as a fraction of the region; together with DisplayAlign.After this lifts
        /// the text off the bottom edge.
        /// </summary>
        public double MarginBotton
        {
            get { return _style.Padding.Bottom.Value; }
            set { _style.Padding.Bottom.Value = value; }
        }

        #endregion


        #region 初期化

        /// <summary>
        /// Requires a main view model and throws if it is null; presenter lookup is deferred until
        /// the control container is published.
        /// </summary>
        public CaptionsPresenterViewModel(MainViewModel mainViewModel)
        {
            if (mainViewModel == null)
                throw new ArgumentNullAssert("mainViewModel", 0, _errorType);
            _mainViewModel = mainViewModel;

            // ControlContener changes trigger the presenter lookup. Position changes only refresh
            // captions once a presenter exists, because UpdateCaptions uses _presenter.
            _mainViewModel.PropertyChanged += (s, e) => 
            {
                switch (e.PropertyName)
                {
                case "ControlContener":
                    Initialize();
                    break;
                case "PositionValue":
                    if (IsInitialized)
                        UpdateCaptions();
                    break;
                }
            };

            // Default look: a transparent background, white text with a black outline,
            // bottom-aligned and wrapped inside a band 97% wide. All lengths are fractions of the
            // presenter area.
            _style = new TimedTextStyle()
            {
                BackgroundColor = Color.FromArgb(0, 0, 0, 0),
                Origin = { Left = new Length() { Unit = LengthUnit.Percentage, Value = 0.015 }, Top = new Length() { Unit = LengthUnit.Percentage, Value = 0 } },
                Extent = { Width = new Length() { Unit = LengthUnit.Percentage, Value = 0.97 }, Height = new Length() { Unit = LengthUnit.Percentage, Value = 1 } },
                DisplayAlign = DisplayAlign.After,
                Padding = { Bottom = new Length() { Unit = LengthUnit.Percentage, Value = 0.05 } },
                WrapOption = TextWrapping.Wrap,
                FontFamily = new FontFamily("Arial"),
                FontSize = new Length() { Unit = LengthUnit.Percentage, Value = 0.04 },
                OutlineColor = Colors.Black,
                Color = Colors.White,
            };

            _wmv = new Dictionary<string, Tuple<string, string>>();

            _tracks = new Dictionary<string, IList<CaptionItem>>();

            _selectedLanguage = EvteNorSettings.getInstance().SelectedCaptionLanguage;
        }

        /// <summary>
        /// Both controls are looked up from the root of the container's visual tree. Event handlers
        /// and the validator are attached only when a presenter is found.
        /// </summary>
        private void Initialize()
        {
            var root = VisualTreeHelper.GetRoot(_mainViewModel.ControlContener);
            _mediaElement = root.GetVisualChild<SmoothStreamingMediaElement>();
            _presenter = root.GetVisualChild<CaptionsPresenter>();

            if (_presenter != null)
            {
                // Resizing is queued on the presenter's dispatcher instead of run inline, so it
                // reads the media element's size after these events finish.
                _mediaElement.MediaOpened += (s, e) => _presenter.Dispatcher.BeginInvoke(ResizePresenter);
                _mediaElement.SizeChanged += (s, e) => _presenter.Dispatcher.BeginInvoke(ResizePresenter);
                // When the presenter itself resizes, its block regions are stretched to match.
                _presenter.SizeChanged += (s, e) => ResizeBlockRegions();

                // From here on ValidatePlayInfo runs for each play request, which lets subtitle
                // loading delay playback of local files.
                _mainViewModel.PlayInfoValidators.Add(ValidatePlayInfo);
                RaisePropertyChanged("IsInitialized");
            }

            log.Debug(string.Format("字幕コントロール初期化: IsInitialized={0}", IsInitialized));
        }

        /// <summary>
        /// Fits the presenter to the displayed video rectangle rather than the whole element.
        /// Example: a 1280x600 area with 1920x1080 video gives 600*1920/1080 ≈ 1066.7 &lt; 1280, so
        /// the presenter is 1066.7x600. A 1280x900 area gives 1600 &gt; 1280, so its height becomes
        /// 1280*1080/1920 = 720.
        /// </summary>
        private void ResizePresenter()
        {
            var size = _mediaElement.RenderSize;
            // While the natural video size is still unknown (zero), the presenter covers the full
            // render area.
            if (_mediaElement.NaturalVideoWidth > 0 && _mediaElement.NaturalVideoHeight > 0)
            {
                var sz = new Size(_mediaElement.NaturalVideoWidth, _mediaElement.NaturalVideoHeight);
                if (size.Width > (size.Height * sz.Width / sz.Height))
                    size.Width = size.Height * sz.Width / sz.Height;
                else
                    size.Height = size.Width * sz.Height / sz.Width;
            }

            _presenter.Width = size.Width;
            _presenter.Height = size.Height;
        }

        /// <summary>
        /// Each block region takes the presenter's rendered size, so the percentage origin and
        /// extent resolve against the video area.
        /// </summary>
        private void ResizeBlockRegions()
        {
            var size = _presenter.RenderSize;
            foreach (var item in _presenter.Items.OfType<CaptionBlockRegion>())
            {
                item.Width = size.Width;
                item.Height = size.Height;
            }
        }

        private void UpdateCaptions()
        {
            // No update is sent while the bitrate combo box holds a non-zero
            // BeforeChangeMediaPosition.
            if (_mainViewModel.BitrateComboBox != null && _mainViewModel.BitrateComboBox.BeforeChangeMediaPosition != TimeSpan.Zero)
                return;

            var position = TimeSpan.FromSeconds(_mainViewModel.Media.PositionValue);
            var isDragging = _mainViewModel.SeekBar.IsPositionDraging;
            _presenter.UpdateCaptions(position, isDragging);
        }

        /// <summary>
        /// Rebuilds the whole overlay: one CaptionRegion holding one CaptionElement per cue. Null
        /// items give an empty region, which still replaces the previous one.
        /// </summary>
        private void SetCaptionItems(IList<CaptionItem> items)
        {
            log.Debug(string.Format("字幕要素構築開始: Count={0}", (items == null) ? 0 : items.Count));

            // The region and each element get clones of the style's lengths rather than the
            // template's own Length instances.
            var root = new CaptionRegion()
            {
                Style =
                {
                    BackgroundColor = _style.BackgroundColor,
                    Origin = _style.Origin.Clone(),
                    Extent = _style.Extent.Clone(),
                    Padding = _style.Padding.Clone(),
                    DisplayAlign = _style.DisplayAlign,
                    WrapOption = _style.WrapOption,
                }
            };
            foreach (var item in (items ?? new CaptionItem[0]))
            {
                var caption = new CaptionElement()
                {
                    Begin = item.Begin,
                    End = item.End,
                    Content = item.Content,
                    Style =
                    {
                        FontFamily = _style.FontFamily,
                        FontSize = _style.FontSize.Clone(),
                        OutlineWidth = new Length() { Unit = LengthUnit.Pixel, Value = 1 },
                        OutlineColor = _style.OutlineColor,
                        Color = _style.Color,
                        Origin = root.Style.Origin.Clone(),
                        Extent = root.Style.Extent.Clone(),
                    },
                };
                root.Children.Add(caption);
            }

            // Replacing ItemsSource discards the previous region tree entirely.
            _presenter.ItemsSource = new[]
            {
                new CaptionBlockRegion() { CaptionRegion = root },
            };

            log.Debug("字幕要素構築完了");

            // Size and position are refreshed on the dispatcher after the new items are assigned,
            // so a rebuild shows the cues for the current time without waiting for the next
            // position change.
            _presenter.Dispatcher.BeginInvoke(() =>
            {
                ResizePresenter();
                ResizeBlockRegions();
                UpdateCaptions();
            });
        }

        /// <summary>
        /// Returns false only for a local file whose content ID was read. In that case play is
        /// invoked later from the web callbacks, or RetrySetPlayInfo is requested when the cache is
        /// current. Every other path returns true.
        /// </summary>
        private bool ValidatePlayInfo(IPlayInfo playInfo, Action play)
        {
            // Drops the previous content's tracks before any new ones arrive.
            Clear();

            if (playInfo is PurchasedPlayInfo)
            {
                var cid = (playInfo as PurchasedPlayInfo).ContentID;
                var pid = (playInfo as PurchasedPlayInfo).ProductID;
                var part = (playInfo.Parent as PurchasedPlaylistItem).Part.ToString();
                log.Debug(string.Format("ST字幕取得開始: cid={0}, pid={1}, part={2}", cid, pid, part));
                new GetSubtitlesTypeModel(
                    _mainViewModel,
                    (types, stamp) =>
                    {
                        log.Debug(string.Format("ST字幕リスト取得成功: types={0}, stamp={1}", string.Join(",", types), stamp));
                        // Announces every language before any download, so each one is selectable
                        // at once and shows empty captions until its data arrives.
                        PrepareTracks(types);
                        foreach (var type in types)
                        {
                            log.Debug(string.Format("ST字幕データ取得開始: type={0}, cid={1}, pid={2}, part={3}", type, cid, pid, part));
                            // One independent request per language. A failure is only logged, so
                            // that language keeps a null track.
                            new GetSubtitlesUriModel(_mainViewModel,
                                vtt =>
                                {
                                    log.Debug(string.Format("ST字幕データ取得成功: type={0}", type));
                                    SetTrackWebVTT(type, vtt);
                                },
                                (response, errorCode) =>
                                {
                                    log.Debug(string.Format("ST字幕データ取得失敗: type={0}", type));
                                },
                                type, cid, pid, part, null, null).execute();
                        }
                    },
                    (response, errorCode) =>
                    {
                        log.Debug(string.Format("ST字幕リスト取得失敗: code={0}", errorCode));
                    }, 
                    cid, pid, part, null).execute();
                return true;
            }
            else if (playInfo is LocalPlayInfo)
            {
                var path = playInfo.SelectPlayUri.Url.ToPath();
                var infos = GetCIDAndHash(path);
                var cid = infos.Item1;
                var hash = infos.Item2;
                // Without a content ID (including a cached parse failure) there is nothing to look
                // up, and playback continues without subtitles.
                if (string.IsNullOrEmpty(cid))
                    return true;

                log.Debug(string.Format("DL字幕リスト取得開始: cid={0}, hash={1}", cid, hash));
                new GetSubtitlesTypeModel(
                    _mainViewModel,
                    (types, stamp) =>
                    {
                        log.Debug(string.Format("DL字幕リスト取得成功: types={0}, stamp={1}", string.Join(",", types), stamp));
                        PrepareTracks(types);

                        // Uses the cache only when its stored stamp equals the server stamp and
                        // every listed track file exists.
                        if (OfflineSubtitlesExist(playInfo, types, stamp))
                        {
                            log.Debug("DL字幕タイムスタンプ一致");

                            LoadOfflineSubtitles(playInfo);
                            _mainViewModel.RetrySetPlayInfo();
                        }
                        else
                        {
                            log.Debug("DL字幕タイムスタンプ不一致");

                            // The stale cache is removed and the new index written before any
                            // download, so track files appear one by one as each download
                            // succeeds.
                            DeleteOfflineSubtitles(playInfo);
                            PrepareOfflineSubtitles(playInfo, types, stamp);

                            var typelist = types.ToList();

                            // Declared first as null so each lambda can refer to the other: the
                            // failure handler passes both to the login window for another attempt.
                            Action<LicenseInfo> onLoginSuccess =  null;
                            Action<string, int> onLoginFailed = null;

                            onLoginSuccess = licenseInfo =>
                            {
                                log.Debug(string.Format("LicenseUID取得成功: uid={0}", licenseInfo.UID));
                                EvteNorSettings.getInstance().LicenseInfo = licenseInfo;

                                _mainViewModel.LicenseProcessSettings.LicenseUri = licenseInfo.ServerUri;

                                // Playback starts as soon as the license is obtained, before
                                // subtitle downloads; tracks arrive later through SetTrackWebVTT.
                                play();

                                var uid = licenseInfo.UID;
                                foreach (var type in typelist)
                                {
                                    log.Debug(string.Format("DL字幕データ取得開始: type={0}, cid={1}, hash={2}, uid={3}", type, cid, hash, uid));
                                    new GetSubtitlesUriModel(_mainViewModel,
                                        vtt =>
                                        {
                                            log.Debug(string.Format("DL字幕データ取得成功: type={0}", type));
                                            SetTrackWebVTT(type, vtt);
                                            // Each track is applied to the view and cached
                                            // encrypted independently of the others.
                                            SaveOfflineSubtitle(playInfo, type, vtt);
                                        },
                                        (response, errorCode) =>
                                        {
                                            log.Debug(string.Format("DL字幕データ取得失敗: type={0}", type));
                                        },
                                        type, cid, null, null, hash, uid).execute();
                                }
                            };

                            onLoginFailed =
                                (response, errorCode) =>
                                {
                                    log.Debug(string.Format("LicenseUID取得失敗: code={0}", errorCode));
                                    // For the error codes accepted by IsUserNotFoundError the
                                    // login window opens again with the same handlers. Other codes
                                    // are only logged, and play is not called from this path.
                                    if (IsUserNotFoundError(errorCode))
                                    {
                                        (_mainViewModel as MainLocalViewModel).ShowLoginWindow(null, onLoginSuccess, onLoginFailed);
                                    }
                                };

                            log.Debug("LicenseUID取得開始");

                            // With no stored license key the user must log in first; otherwise the
                            // UID is requested directly with the stored key.
                            if (string.IsNullOrWhiteSpace(EvteNorSettings.getInstance().LicenseKey))
                            {
                                (_mainViewModel as MainLocalViewModel).ShowLoginWindow(null, onLoginSuccess, onLoginFailed);
                            }
                            else
                            {
                                new GetLicenseUIDModel(_mainViewModel, null, onLoginSuccess, onLoginFailed).execute();
                            }
                        }
                    },
                    (response, errorCode) =>
                    {
                        log.Debug("DL字幕リスト取得失敗");
                        LoadOfflineSubtitles(playInfo);
                        play();
                    },
                    cid, null, null, hash).execute();
                return false;
            }

            return true;
        }

        /// <summary>
        /// Property notifications are raised only if tracks existed. SelectedLanguage itself is
        /// kept, so it can be reused if the next content has the same language.
        /// </summary>
        public void Clear()
        {
            if (_tracks.Count != 0)
            {
                _tracks.Clear();

                RaisePropertyChanged("IsEmpty");
                RaisePropertyChanged("Languages");
                RaisePropertyChanged("SelectedLanguage");
            }

            if (_presenter.Items.Count != 0)
            {
                _presenter.ItemsSource = null;
            }
        }

        /// <summary>
        /// Validation runs on the caller's thread and throws before anything is queued. The return
        /// value is always false.
        /// </summary>
        public bool PrepareTracks(IEnumerable<string> types)
        {
            var typelist = types.ToList();
            if (!typelist.All(type => IsValidFileName(type)))
                throw new ArgumentAssert("types", 0, _errorType, CommonType.Invalid);

            _presenter.Dispatcher.BeginInvoke(() =>
            {
                // Each language starts with a null entry, meaning announced but not yet loaded.
                // Selecting it then shows an empty caption region until SetTrackWebVTT fills it
                // in. A track already loaded from the offline cache is kept.
                foreach (var type in typelist.Where(type => !_tracks.ContainsKey(type)))
                    _tracks[type] = null;

                // Falls back to DefaultLanguage only when the current choice is not selectable and
                // an "en" track exists; otherwise the selection is left as it is.
                if (!IsSelectableLanguage(_selectedLanguage) && _tracks.ContainsKey(DefaultLanguage))
                    _selectedLanguage = DefaultLanguage;

                RaisePropertyChanged("IsEmpty");
                RaisePropertyChanged("Languages");
                RaisePropertyChanged("SelectedLanguage");
            });

            return false;
        }

        /// <summary>
        /// Replaces or adds the track for the given type on the dispatcher, and rebuilds the
        /// overlay only when that type is the selected language.
        /// </summary>
        public void SetTrackWebVTT(string type, string vtt)
        {
            _presenter.Dispatcher.BeginInvoke(() =>
            {
                _tracks[type] = CaptionItem.ParseWebVTT(vtt).ToList();
                if (type == SelectedLanguage)
                    SetCaptionItems(_tracks[type]);
            });
        }

        /// <summary>
        /// The index file holds stamp.Ticks in decimal on its first line, then one language code
        /// per line. Each track is stored at the index path plus "." plus its code, so codes en and
        /// ja give HASH.en and HASH.ja beside the index file HASH.
        /// </summary>
        private bool OfflineSubtitlesExist(IPlayInfo playInfo, IEnumerable<string> types, DateTime stamp)
        {
            var path = GetOfflineSubtitlesPath(playInfo);
            if (!System.IO.File.Exists(path))
                return false;

            var lines = System.IO.File.ReadLines(path).ToList();
            // An empty index fails because FirstOrDefault returns null. A listed code that fails
            // IsValidFileName, or whose file is missing, also fails.
            return
                (lines.FirstOrDefault() == stamp.Ticks.ToString())
                && lines.Skip(1).All(type => IsValidFileName(type) && System.IO.File.Exists(path + "." + type));
        }

        /// <summary>
        /// Errors are logged and not thrown, so downloads still proceed. A missing index then makes
        /// the next stamp check fail.
        /// </summary>
        private void PrepareOfflineSubtitles(IPlayInfo playInfo, IEnumerable<string> types, DateTime stamp)
        {
            try
            {
                var path = GetOfflineSubtitlesPath(playInfo);

                System.IO.Directory.CreateDirectory(System.IO.Path.GetDirectoryName(path));
                System.IO.File.WriteAllLines(path, new List<string>() { stamp.Ticks.ToString() }.Concat(types));
            }
            catch (Exception e)
            {
                log.Error("オフライン字幕ファイル保存準備失敗", e);
            }
        }

        private void SaveOfflineSubtitle(IPlayInfo playInfo, string type, string vtt)
        {
            try
            {
                var path = GetOfflineSubtitlesPath(playInfo);

                // Track bytes are UTF-8 WebVTT protected with the key from GetProtectKey; the same
                // key is needed by LoadOfflineSubtitles.
                var key = GetProtectKey();
                var bytes = TORVATRA.Cryptography.ProtectedData.Protect(System.Text.Encoding.UTF8.GetBytes(vtt), key);
                System.IO.File.WriteAllBytes(path + "." + type, bytes);
            }
            catch (Exception e)
            {
                log.Error(string.Format("オフライン字幕ファイル保存失敗: type={0}", type), e);
            }
        }

        /// <summary>
        /// Reads the listed codes while skipping the stamp line, which is not checked here. Each
        /// track is decrypted separately, so one bad file is logged and the rest still load.
        /// </summary>
        private void LoadOfflineSubtitles(IPlayInfo playInfo)
        {
            var path = GetOfflineSubtitlesPath(playInfo);
            if (!System.IO.File.Exists(path))
                return;

            var key = GetProtectKey();
            var lines = System.IO.File.ReadLines(path).Skip(1).Where(type => IsValidFileName(type));
            foreach (var type in lines.Where(type => System.IO.File.Exists(path + "." + type)))
            {
                try
                {
                    var ivacryptbytes = System.IO.File.ReadAllBytes(path + "." + type);
                    var bytes = TORVATRA.Cryptography.ProtectedData.Unprotect(ivacryptbytes, key);
                    var vtt = System.Text.Encoding.UTF8.GetString(bytes, 0, bytes.Length);

                    _tracks[type] = CaptionItem.ParseWebVTT(vtt).ToList();
                }
                catch (Exception e)
                {
                    log.Error(string.Format("オフライン字幕ファイル読込失敗: type={0}", type), e);
                }
            }

            // Same fallback as in PrepareTracks, applied after the cached tracks are in place.
            if (!IsSelectableLanguage(_selectedLanguage) && _tracks.ContainsKey(DefaultLanguage))
                _selectedLanguage = DefaultLanguage;

            // The rebuild and notifications are queued on the dispatcher, after the tracks above
            // are loaded.
            _presenter.Dispatcher.BeginInvoke(() =>
            {
                SetCaptionItems((_selectedLanguage != null && _tracks.ContainsKey(_selectedLanguage)) ? _tracks[_selectedLanguage] : null);
                RaisePropertyChanged("IsEmpty");
                RaisePropertyChanged("Languages");
                RaisePropertyChanged("SelectedLanguage");
            });
        }

        /// <summary>
        /// Deletes each listed track file and then the index. An exception stops the remaining
        /// deletions and is only logged.
        /// </summary>
        private void DeleteOfflineSubtitles(IPlayInfo playInfo)
        {
            var path = GetOfflineSubtitlesPath(playInfo);
            if (!System.IO.File.Exists(path))
                return;

            try
            {
                var types = System.IO.File.ReadLines(path).Skip(1).Where(type => IsValidFileName(type));
                foreach (var type in types.Where(type => System.IO.File.Exists(path + "." + type)))
                    System.IO.File.Delete(path + "." + type);
                System.IO.File.Delete(path);
            }
            catch (Exception e)
            {
                log.Error("オフライン字幕ファイル削除失敗", e);
            }
        }

        /// <summary>
        /// The cache layout is Subtitle folder / content ID / hash. Only the local player's view
        /// model supplies that folder.
        /// </summary>
        private string GetOfflineSubtitlesPath(IPlayInfo playInfo)
        {
            var path = playInfo.SelectPlayUri.Url.ToPath();
            var infos = GetCIDAndHash(path);

            var cid = infos.Item1;
            var hash = infos.Item2;
            return System.IO.Path.Combine((_mainViewModel as MainLocalViewModel).LocalFolderPathSettings.Subtitle, cid, hash);
        }

        /// <summary>
        /// The key is the 8-byte FILETIME of the .rnd file's creation time followed by its 16 GUID
        /// bytes, 24 bytes in all. The file is created on first use. Recreating it changes the key,
        /// so tracks cached earlier fail to decrypt and are logged per file when loaded.
        /// </summary>
        private byte[] GetProtectKey()
        {
            var path = System.IO.Path.Combine((_mainViewModel as MainLocalViewModel).LocalFolderPathSettings.Subtitle, ".rnd");

            if (!System.IO.File.Exists(path))
                System.IO.File.WriteAllBytes(path, Guid.NewGuid().ToByteArray());

            var creationTime = new System.IO.FileInfo(path).CreationTime.ToFileTime();
            var randomBytes = System.IO.File.ReadAllBytes(path);
            return BitConverter.GetBytes(creationTime).Concat(randomBytes).ToArray();
        }

        /// <summary>
        /// Reads the ASF file at most once per path, because the result, or (null, null) on
        /// failure, stays in _wmv.
        /// </summary>
        private Tuple<string, string> GetCIDAndHash(string path)
        {
            if (!_wmv.ContainsKey(path))
            {
                try
                {
                    using (var stream = new ASFFileStream(path))
                        _wmv[path] = new Tuple<string, string>(stream.GetCID(), stream.GetHash());
                }
                catch (Exception e)
                {
                    log.Error("wmvファイル解析失敗: " + path, e);
                    _wmv[path] = new Tuple<string, string>(null, null);
                }
            }
            return _wmv[path];
        }

        /// <summary>
        /// Error codes for which the local login failure handler opens the login window again.
        /// </summary>
        private bool IsUserNotFoundError(int errorCode)
        {
            switch (errorCode)
            {
            case 102:
            case 301:
            case 303:
            case 307:
            case 308:
                return true;
            default:
                return false;
            }
        }

        /// <summary>
        /// Allows letters and digits only, so a language code is safe to use as a file name suffix;
        /// codes with '.', '/' or '-' are rejected.
        /// </summary>
        private bool IsValidFileName(string name)
        {
            return name.All(char.IsLetterOrDigit);
        }

        #endregion
    }
}
