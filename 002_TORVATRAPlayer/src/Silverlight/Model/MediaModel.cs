/*
 * Base media controller shared by the player view models. It creates the media element manager on
 * load, and on open it builds a 50 ms refresh timer and starts playback. At the end of an item it
 * moves to the next playable playlist item or stops. It also supplies the time strings and seek
 * bar values. Every change notification is raised on the main view model, so bindings read these
 * names from it. MediaElement is null until MediaLoaded runs and the refresh timer until
 * MediaOpened runs, so play and pause need load and open first.
 */
using System;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Controls.Primitives;
using System.Windows.Threading;
using Microsoft.Web.Media.SmoothStreaming;
using TORVATRA.Common;
using TORVATRA.Error;
using TORVATRA.Log;
using TORVATRA.Player.Data;
using TORVATRA.Player.Data.WWW;
using TORVATRA.Player.Silverlight.MediaElement;
using TORVATRA.Player.Silverlight.ViewModel;

namespace TORVATRA.Player.Silverlight.Model.ControlAPI
{
	/// <summary>
	/// メディア管理クラス
	/// </summary>
	public class MediaModel : Player.ViewModel.IMainViewModel
	{
        /// <summary>ログ </summary>
        private static Logger log = new Logger(typeof(MediaModel));
        /// <summary>エラータイプ </summary>
        private static ErrorCodesAndType _errorType = new ErrorCodesAndType(MajorCode.Logic_Media, MinorCode.MODEL_COMMON, ProcessType.MODEL_MEDIA);

		/// <summary>
		/// メインビューモデル
		/// </summary>
		private MainViewModel _mainViewModel;
		/// <summary>プログレスバー</summary>
		private DispatcherTimer _progressTimer;
		/// <summary>プレビュー位置</summary>
		private double _workPosition = 0;
		/// <summary>再生・一時停止ボタンオブジェクト</summary>
		private ToggleButton _playPauseButton;

		/// <summary>
		/// Built in the constructor like the other commands. Its handler keeps the toggle button so
		/// that play, pause and stop can set its checked state.
		/// </summary>
		public Command PlayPauseButtonLoadedCommand;

        /// <summary>タイトル文字列 </summary>
		private string title_ = "EvteNor";

        /// <summary>
        /// コンストラクタ
        /// </summary>
        /// <param name="mainViewModel">メインビューモデル</param>
		public MediaModel(MainViewModel mainViewModel)
		{
			if (mainViewModel == null) throw new ArgumentNullAssert("mainViewModel", 0, _errorType);
			_mainViewModel = mainViewModel;
			// The title starts as the resource player title and is reset to it on every Stop.
			Title = _mainViewModel.MessageResource.UI_PlayerContenerIF_DL_PlayerTitle;

			PlayCommand = new Command(Play, CanPlay);
			PauseCommand = new Command(Pause, CanPause);
			MediaLoadedCommand = new Command(MediaLoaded);
			MediaOpenedCommand = new Command(MediaOpened);
			MediaEndedCommand = new Command(MediaEnded);
			PlayPauseButtonLoadedCommand = new Command(PlayPauseButtonLoaded);
			CurrentStateChangedCommand = new Command(CurrentStateChanged);
		}

        /// <summary>プレイリスト最初の再生可能を取得する </summary>
        /// <returns>
        /// プレイリストの先頭に関して、
        /// 再生可能な場合はその情報を必要、
        /// 再生不可能な場合はnullを返す
        /// </returns>
        private IPlaylistItem GetFirstPlayItem()
		{
			// The list is scanned in order and the first item with IsPlay set is returned. A
			// missing list or a list with no playable item gives null.
			if (_mainViewModel.Playlist == null) return null;
			if (_mainViewModel.PlayListContext.PlayList == null) return null;

			for (int i = 0; i < _mainViewModel.PlayListContext.PlayList.Count; i++)
			{
				IPlaylistItem item = _mainViewModel.PlayListContext.PlayList[i];
				if (item.IsPlay) return item;
			}

			return null;
		}

        /// <summary>再生可能な要素の有無判定</summary>
        /// <returns>再生プレイリストに一つも再生可能な要素がないならばtrueを返す</returns>
        public bool isAllNotPlay()
        {
            // True when no item in the play list is playable, including when either list is
            // missing.
            return GetFirstPlayItem() == null;
        }

		/// <summary>再生ボタン押下時</summary>
		public virtual void Play(object obj = null)
		{
			// With nothing selected, Play only selects the first playable item and returns,
			// without starting the element or the timer.
			if (_mainViewModel.SelectedPlaylistItem == null)
			{
				// 初期化/プレイリスト更新や切り替え時に、先頭アイテムをセットする
				IPlaylistItem item = GetFirstPlayItem();
				if (item != null) _mainViewModel.SelectedPlaylistItem = item;

				return;
			}

			// The selection change is re-announced so the playlist view highlights the item being
			// played.
			_mainViewModel.PlayListContext.RaisePropertyChanged("SelectedItem");
			if (_playPauseButton != null) _playPauseButton.IsChecked = true;
			// After starting playback, the bindings whose values depend on the open media are told
			// to re-read.
			MediaElement.Play();

			RaisePropertyChanged("PositionMaximun");
			RaisePropertyChanged("PlayInfo");
			RaisePropertyChanged("DisplayBitrate");
			RaisePropertyChanged("BitrateComboBox");
			RaisePropertyChanged("DisplayCam");
			RaisePropertyChanged("CamComboBox");
			RaisePropertyChanged("PlayPauseButtonEnabled");
            RaisePropertyChanged("BitrateComboBoxVisibility");

			_mainViewModel.SeekTimeDisplay.SeekTimerAreaVisibility = Visibility.Collapsed;
			// The refresh timer is created in MediaOpened, so this path relies on an open having
			// happened.
			_progressTimer.Start();
			_mainViewModel.SeekBar.RaiseCanExecuteChanged();
		}
		/// <summary>再生ボタン有効判定</summary>
		private bool CanPlay(object arg)
		{
			// Play is allowed once the element exists and either media is open or a playable item
			// can be selected.
			return MediaElement != null &&
				(MediaElement.IsOpen ||
				GetFirstPlayItem() != null);
		}

		/// <summary>プレイリスト再生</summary>
		public Command PlayCommand { get; private set; }

		/// <summary>再生・一時停止ボタンの有効状態の変更を行う</summary>
		protected object PlayChackChangedProc()
		{
			// Only raises the enabled-state notification for the play/pause button. The null
			// result carries no meaning.
			RaisePropertyChanged("PlayPauseButtonEnabled");
			return null;
		}

		/// <summary>一時停止ボタン押下時</summary>
		public void Pause(object obj = null)
		{
			// Pause toggles: playing media is paused and the refresh timer stops. Any other state
			// resumes playback and restarts the timer.
			if (MediaElement.IsPlaying)
			{
				if (_playPauseButton != null) _playPauseButton.IsChecked = false;
				RaisePropertyChanged("PlayPauseButtonEnabled");

				MediaElement.Pause();

				if (_progressTimer.IsEnabled) _progressTimer.Stop();
			}
			else
			{
				MediaElement.Play();
				_progressTimer.Start();
			}
		}
		/// <summary>一時停止ボタン有効判定</summary>
		private bool CanPause(object arg)
		{
			if (MediaElement == null) return false;
			return MediaElement.IsPlaying || MediaElement.IsPaused;
		}
		/// <summary>プレイリスト一時停止</summary>
		public Command PauseCommand { get; private set; }

		/// <summary>プレイリスト停止</summary>
		public virtual void Stop(object obj = null)
		{
            if (_mainViewModel.SelectedPlaylistItem != null)
            {
                log.Debug("停止 index=" + _mainViewModel.SelectedPlaylistItem.Index + " Name=" + _mainViewModel.SelectedPlaylistItem.Name);
            }
			// Stop checks the element and the timer for null, so it can run before any load or
			// open.
			if (MediaElement != null) MediaElement.Stop();
			if (_progressTimer != null) _progressTimer.Stop();

			// One refresh after stopping lets the time displays show their zero values, since a
			// stopped element reads as "00：00：00".
			Update(null, null);
			
			_mainViewModel.SeekBar.RaiseCanExecuteChanged();
			
			if (_mainViewModel.BitrateComboBox != null)
			{
				// Clearing the bitrate items lets the bitrate combo box visibility be re-evaluated
				// for the empty state.
				_mainViewModel.BitrateComboBox.BitrateItems = null;
				RaisePropertyChanged("BitrateComboBoxVisibility");
			}
			
			RaisePropertyChanged("PositionMaximun");
			RaisePropertyChanged("PlayPauseButtonEnabled");
            
			if (_playPauseButton != null) _playPauseButton.IsChecked = false;
			Title = _mainViewModel.MessageResource.UI_PlayerContenerIF_DL_PlayerTitle;

			_mainViewModel.SeekTimeDisplay.SeekTimerAreaVisibility = Visibility.Collapsed;
			// Clearing the selection makes the next Play select the first playable item again. The
			// local player then shows its welcome window.
			_mainViewModel.SelectedPlaylistItem = null;
			
			if (_mainViewModel is MainLocalViewModel) _mainViewModel.WelcomeWindowVisibility = Visibility.Visible;
		}

		/// <summary>ロード処理登録</summary>
		protected virtual void MediaLoaded(object parameter)
		{
            log.Debug("メディアロード処理開始");

			// A new manager is created on every load, replacing any earlier one.
			MediaElement = new MediaElementManager(_mainViewModel, parameter);
			RaisePropertyChanged("Volume");

            log.Debug("メディアロード処理完了");
        }
		/// <summary>ロード処理登録</summary>
		public Command MediaLoadedCommand { get; protected set; }

		/// <summary>オープン処理登録</summary>
		protected virtual void MediaOpened(object parameter)
		{
            log.Debug("メディアオープン処理開始");

			// The timer exists only from first open onward and refreshes position and time
			// displays every 50 ms. The previous item's timer stops before a new one is made.
			if (_progressTimer != null) _progressTimer.Stop();
			_progressTimer = new DispatcherTimer();
			_progressTimer.Interval = TimeSpan.FromMilliseconds(50);
			_progressTimer.Tick += new EventHandler(Update);
			
			// Called without an argument. With no selection, this only selects the first playable
			// item.
			Play();

            log.Debug("メディアオープン処理完了");
        }
		/// <summary>オープン処理登録</summary>
		public Command MediaOpenedCommand { get; private set; }

		/// <summary>完了処理登録(次の再生可能な動画の再生)</summary>
		protected virtual void MediaEnded(object parameter)
		{
            log.Debug("メディア完了処理開始");

			// At the end of an item the next playable one is selected. When there is none, the
			// player stops and its state is reset.
			IPlaylistItem item = _mainViewModel.GetPlayableAfterNow();
			if (item == null)
			{
				_mainViewModel.Media.Stop();
			}
            else
            {
                log.Debug("プレイリスト次へ index=" + item.Index+" Name="+item.Name);
                _mainViewModel.SelectedPlaylistItem = item;
            }

            log.Debug("メディア完了処理終了");
        }
		/// <summary>完了処理登録</summary>
		public Command MediaEndedCommand { get; private set; }

		/// <summary>状態変更処理</summary>
		protected virtual void CurrentStateChanged(object parameter)
		{
			// The loading states (opening, buffering, individualizing, acquiring a license) run
			// the animation with that state, and any other state stops it.
			switch (MediaElement.CurrentState)
			{
				case SmoothStreamingMediaElementState.Opening:
				case SmoothStreamingMediaElementState.Buffering:
				case SmoothStreamingMediaElementState.Individualizing:
				case SmoothStreamingMediaElementState.AcquiringLicense:
					_mainViewModel.Animation.Start(MediaElement.CurrentState);
					break;
				default:
					_mainViewModel.Animation.Stop();
					break;
			}
		}
		/// <summary>状態変更処理</summary>
		public Command CurrentStateChangedCommand { get; private set; }

		/// <summary>プレイヤタイトル文字列</summary>
		public string Title
		{
			get { return title_; }
			set
			{
				title_ = value;
				RaisePropertyChanged("Title");
			}
		}

        /// <summary>プレイヤ現在位置表示</summary>
		public string CurrentTime
		{
			get
			{
				// Stopped or unopened media shows zeros.
				if (MediaElement == null || MediaElement.IsStopped || !MediaElement.IsOpen) return "00：00：00";

				// isHour defaults to true, so a failed Duration read falls back to hours format.
				// For example, 3725 s shows "01：02：05", while a clip under an hour at 125 s shows
				// "02：05".
				bool isHour = true;
				try
				{
					isHour = MediaElement.Duration.Hours > 0;
				}
				catch (Exception)
				{} // MediaElement.Duration 変換エラー回避対応
				
				if (!isHour) return MediaElement.Position.ToString(@"mm\：ss");
				return MediaElement.Position.ToString(@"hh\：mm\：ss");
			}
		}

        /// <summary>プレイヤ最大位置表示</summary>
		public string TotalTime
		{
			get
			{
				if (MediaElement == null || MediaElement.IsStopped || !MediaElement.IsOpen) return "00：00：00";

				TimeSpan duration;
				bool isHour = true;
				try
				{
					duration = MediaElement.Duration;
					isHour = duration.Hours > 0;
				}
				catch (Exception)
				{ // MediaElement.Duration 変換エラー回避対応
					// Unlike CurrentTime, a failed Duration read here shows zeros instead of a
					// formatted value.
					return "00：00：00";
				}

				if (!isHour) return duration.ToString(@"mm\：ss");
				return duration.ToString(@"hh\：mm\：ss");
			}
		}

        /// <summary>プレイヤ 現在位置取得/設定</summary>
		public double PositionValue
		{
			get
			{
				// While the thumb is dragged, the getter returns the value the slider wrote
				// instead of the media position, so the thumb follows the drag instead of jumping
				// back.
				if (_mainViewModel.SeekBar.IsPositionDraging) return _workPosition;
				return MediaElement != null && !MediaElement.IsStopped ?
					MediaElement.Position.TotalSeconds : 0;
			}
			set
			{
				_workPosition = value;
			}
		}

		/// <summary>プレイヤ 最大位置取得</summary>
		public double PositionMaximun
		{
			get
			{
				// The seek bar maximum is 0 while opening or when not playing or paused, and also
				// when Duration cannot be read.
				if (MediaElement == null || MediaElement.IsOpening ||
				   (!MediaElement.IsPlaying && !MediaElement.IsPaused)) return 0d;

				try { return MediaElement.Duration.TotalSeconds; }
				catch { return 0d; } // MediaElement.Duration 変換エラー回避対応
			}
		}

		/// <summary>再生・一時停止ボタンオブジェクトを保存（主にキーボード操作用）</summary>
		private void PlayPauseButtonLoaded(object sender)
		{
			_playPauseButton = sender as ToggleButton;
		}

		/// <summary>再生・一時停止ボタンを表示上「一時停止」に変更（主にキーボード操作用）</summary>
		public void PlayPauseButtonToPause()
		{
			_playPauseButton.IsChecked = true;
		}

        /// <summary>プレイヤ位置、現在位置、最大位置更新</summary>
		protected virtual void Update(object o, EventArgs e)
		{
			RaisePropertyChanged("PositionValue");
			// PositionValue is always re-announced, but the time strings stay frozen during a
			// drag.
			if (_mainViewModel.SeekBar != null && !_mainViewModel.SeekBar.IsPositionDraging)
			{
				RaisePropertyChanged("CurrentTime");
				RaisePropertyChanged("TotalTime");
			}
			RaisePropertyChanged("SeekTimeDisplay");
		}

		/// <summary>
		/// Set by MediaLoaded and null before the first load.
		/// </summary>
		public Player.SmoothStreaming.IMediaElementManager MediaElement { get; protected set; }

		/// <summary>画面更新通知</summary>
		/// <param name="name">プロパティ名</param>
		protected void RaisePropertyChanged(string name)
		{
			// Every notification goes to the main view model, so views bind to these names there
			// rather than on this object.
			_mainViewModel.RaisePropertyChanged(name);
		}
	}
}
