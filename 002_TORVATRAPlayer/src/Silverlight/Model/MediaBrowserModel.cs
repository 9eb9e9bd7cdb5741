/*
 * Extends MediaModel for the in-browser player. After the base load creates the media element, it
 * starts one web-API request chosen by startup parameters: purchased playlist, live stage info or
 * license server address, with any failure logged. On the first open it adjusts the window size
 * once. Play restores the position saved before a bitrate change and re-checks it one second later
 * with a timer.
 */
using System;
using TORVATRA.Common;
using TORVATRA.Error;
using TORVATRA.Log;
using TORVATRA.Player.Data.WWW;
using TORVATRA.Player.Settings;
using TORVATRA.Player.Silverlight.Model.WebAPI;
using TORVATRA.Player.Silverlight.ViewModel;
using System.Windows.Threading;

namespace TORVATRA.Player.Silverlight.Model.ControlAPI
{
	/// <summary>
	/// メディア管理クラス
	/// </summary>
	public class MediaBrowserModel : MediaModel
	{
		/// <summary>ログ </summary>
		private static Logger log = new Logger(typeof(MediaBrowserModel));
		/// <summary>エラータイプ </summary>
		private static ErrorCodesAndType _errorType = new ErrorCodesAndType(MajorCode.Logic_Media, MinorCode.MODEL_BROWSER, ProcessType.MODEL_MEDIA);

		/// <summary>メインビューモデル</summary>
		private MainBrowserViewModel _mainViewModel;
		/// <summary>ブラウザ外実行</summary>
		protected bool isOOB;
        /// <summary>初回フラグ</summary>
        protected bool isFirst;
  
        #region ビットレート変更時キャプチャ対応
        /// <summary>ビットレート変更後の再生位置調整タイマ</summary>
        private DispatcherTimer _positionResume;
        #endregion
		
        /// <summary>
		/// コンストラクタ
		/// </summary>
		/// <param name="mainViewModel">メインビューモデル</param>
		public MediaBrowserModel(MainBrowserViewModel mainViewModel)
			: base(mainViewModel)
		{
			// The base constructor has already rejected a null view model, so this typed copy
			// needs no check of its own.
			_mainViewModel = mainViewModel;

            isFirst = true;
            // With isOOB false as set here, the first open takes the browser window-size branch.
            isOOB = false;

			// プレイリスト再生ボタン押下不能対応
			PurchasedPlaylistItem.PlayChackChangedProc = PlayChackChangedProc;
		}

        /// <summary>メディア取り込み時処理</summary>
        protected override void MediaLoaded(object parameter)
        {
            // The base call runs first so that MediaElement exists before any request uses the
            // view model.
            base.MediaLoaded(parameter);

            InitParams init = TORVATRA.Player.Settings.InitParams.getInstance(null);
            // The purchased-playlist setting takes priority over the live setting. The license
            // server request runs only when neither is set.
            if (init.IsPlayPurchased)
            { // API取得
                PurchasedPlaylist pp = _mainViewModel.Playlist as PurchasedPlaylist;
				// The purchased playlist is requested only when the current playlist is a
				// PurchasedPlaylist whose IsEndOfList flag is false.
				if (pp != null && !pp.IsEndOfList)
                {
                    try
                    {
                        new GetPurchasedPlaylistModel(_mainViewModel).execute();
                    }
                    catch (Exception ex) { log.Error("購入プレイリスト取得失敗", ex); }
                }
            }
            else if (init.IsLiveLOD)
            {
                try { // LOD Live
                    InitParams ini = InitParams.getInstance(null);
                    // Stage info is requested only when the first-play item has no play info yet.
                    // A bad FirstPlay index throws inside the try and is logged like any other
                    // failure.
                    if (ini.Playlist.Item[ini.FirstPlay].PlayInfo == null)
                        new GetLODLiveStageInfoModel(_mainViewModel).execute();
                }
                catch (Exception ex)
                {
                    log.Error("AKB48グループ LOD Live用公演情報取得失敗", ex);
                }
            }
            else
            { // ライセンスサーバー取得
                try { new GetSampleLicenseServerUriModel(_mainViewModel).execute();}
                catch (Exception ex) { log.Error("ライセンスサーバーURL取得失敗", ex); }
            }
        }
        /// <summary>メディア取り込み時処理</summary>
        protected override void MediaOpened(object parameter)
        {
            base.MediaOpened(parameter);
            // 初回ロード時の特殊処理
            if (isFirst)
            {
                // isFirst limits this resizing to the first open after construction.
                if (isOOB)
                {
                    // Out of browser, the window is resized only for live playback. In the browser
                    // it follows the browser size unless promotion or live playback is set.
                    if (TORVATRA.Player.Settings.InitParams.getInstance(null).IsLiveLOD)
                        _mainViewModel.ChangeDisplayMode.ChangeWindowsSize();
                }
                else if (!TORVATRA.Player.Settings.InitParams.getInstance(null).IsPlayPromotion &&
                    !TORVATRA.Player.Settings.InitParams.getInstance(null).IsLiveLOD)
                    // それ以外はブラウザに合わせてウインドウサイズ変更
                    _mainViewModel.ChangeDisplayMode.ChangeBrowserWindowsSize();

                isFirst = false;
            }
        }

        #region ビットレート変更時キャプチャ対応
        /// <summary>
        /// プレイ処理
        /// </summary>
        /// <param name="obj">不定データ</param>
        public override void Play(object obj = null)
        {
            // A zero saved position means no restore is pending. A saved position at or past the
            // duration is ignored.
            TimeSpan resume = _mainViewModel.BitrateComboBox.BeforeChangeMediaPosition;
            if (resume != TimeSpan.Zero && resume < MediaElement.Duration)
            {
                MediaElement.Position = resume;
                // One second later the position is checked again, because the first seek may not
                // take effect. A timer from an earlier Play stops first.
                if (_positionResume != null) _positionResume.Stop();
                _positionResume = new DispatcherTimer();
                _positionResume.Interval = TimeSpan.FromSeconds(1);
                _positionResume.Tick += PositionResumeTick;
                _positionResume.Start();
                log.Info("ビットレート変更 再生位置復元" + MediaElement.Position.ToString());
            }
            // The base Play runs whether or not a restore happened, so the restore is only an
            // extra seek before normal playback.
            base.Play(obj);
        }

        /// <summary>
        /// 再生位置タイマー
        /// </summary>
        private void PositionResumeTick(object o, EventArgs e)
        {
            TimeSpan resume = _mainViewModel.BitrateComboBox.BeforeChangeMediaPosition;
            // The second seek happens only if playback is still within its first 5 s, which shows
            // the first seek did not hold. With a saved 300 s, a position of 1 s is moved back to
            // 300 s, while 301 s is left alone.
            if (resume != TimeSpan.Zero && resume < MediaElement.Duration && MediaElement.Position < TimeSpan.FromSeconds(5))
            {
                MediaElement.Position = resume;
                log.Info("ビットレート変更 再生位置復元2 " + MediaElement.Position.ToString());
            }

            // Clearing the saved position ends the pending restore, so later Play calls won't
            // seek. The timer stops after this single tick.
            _mainViewModel.BitrateComboBox.BeforeChangeMediaPosition = TimeSpan.Zero;
            _positionResume.Stop();
        }

        #endregion
	}
}
