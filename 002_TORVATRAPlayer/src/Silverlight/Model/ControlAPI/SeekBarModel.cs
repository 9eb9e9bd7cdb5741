/*
 * Drives the seek bar. The SeekBarSlider is captured on Loaded, where a click handler is added
 * that also receives mouse-downs already marked handled. Dragging the thumb pauses playback; on
 * release it seeks to the slider value and resumes. Mouse moves feed the hover time display. The
 * drag and mouse commands share CanExecute, which allows them only while media is paused or
 * playing, or a drag is under way. A click at or past the duration moves to the next playable item
 * or stops.
 */
using System;
using System.Windows;
using System.Windows.Input;
using System.Windows.Controls;
using System.Windows.Controls.Primitives;
using TORVATRA.Error;
using TORVATRA.Common;
using TORVATRA.Log;
using TORVATRA.Player.Data;
using TORVATRA.Player.Silverlight.ViewModel;
using TORVATRA.Player.Silverlight.Control;
using TORVATRA.Player.ViewModel;

namespace TORVATRA.Player.Silverlight.Model.ControlAPI
{
	/// <summary>
	/// シークバー操作を担当
	/// </summary>
	/// <since>16.0</since>
	public class SeekBarModel
	{
		#region メンバーフィールド
		/// <summary>
		/// ログ
		/// </summary>
		private static Logger log = new Logger(typeof(SeekBarModel));

		// プロセス分類
		private static ErrorCodesAndType _errorType = new ErrorCodesAndType(MajorCode.CONTROL, MinorCode.PMM, ProcessType.SEEKBAR);

		// メインビューモデル
		private MainViewModel _mainViewModel;


		#endregion

		#region プロパティ
		public Command LoadedCommand { get; private set; }

		public Command DragStartedCommand { get; private set; }

		public Command DragCompletedCommand { get; private set; }

		public Command MouseMoveCommand { get; private set; }

		public Command MouseEnterCommand { get; private set; }

		public Command MouseLeaveCommand { get; private set; }

		/// <summary>
		/// SeekBarコントロール
		/// </summary>
		public SeekBarSlider SeekBar { get; private set; }

		/// <summary>
		/// Set to true from DragStarted until DragCompleted, so CanExecute stays true throughout a
		/// drag.
		/// </summary>
		public bool IsPositionDraging { get; private set; }
		#endregion

		#region コンストラクタ

		/// <summary>
		/// SeekBarModelのコンストラクタ
		/// </summary>
		/// <since>16.0</since>
		/// <param name="mainViewModel">メインビューモデル</param>
		public SeekBarModel(MainViewModel mainViewModel)
		{
			if (null == mainViewModel)
			{
				throw new ArgumentNullAssert("mainViewModel", 0, _errorType);
			}

			// メインビューモデルのインスタンスを保持
			_mainViewModel = mainViewModel;

			// Starts false, so before any media plays the gated commands are disabled.
			IsPositionDraging = false;

			// Loadedでコントロールすうぃ、ハンドラを追加する　MouseLeftButtonDown　はイベントではないので。
			LoadedCommand = new Command(Loaded);
			// Every command except LoadedCommand is gated by CanExecute.
			DragStartedCommand = new Command(DragStarted, CanExecute);
			DragCompletedCommand = new Command(DragCompleted, CanExecute);
			MouseMoveCommand = new Command(MouseMove, CanExecute);
			MouseEnterCommand = new Command(MouseEnter, CanExecute);
			MouseLeaveCommand = new Command(MouseLeave, CanExecute);

		}
		#endregion

		#region メソッド
		/// <summary>
		/// Re-evaluates CanExecute for the five gated commands; LoadedCommand is not included.
		/// </summary>
		public void RaiseCanExecuteChanged()
		{
			DragStartedCommand.RaiseCanExecuteChanged();
			DragCompletedCommand.RaiseCanExecuteChanged();
			MouseMoveCommand.RaiseCanExecuteChanged();
			MouseEnterCommand.RaiseCanExecuteChanged();
			MouseLeaveCommand.RaiseCanExecuteChanged();
		}

		/// <summary>
		/// CanExecute
		/// </summary>
		/// <since>16.0</since>
		public bool CanExecute(object o)
		{
			// 動画の状態(停止中なら一時停止中でも、再生中でもない)は、この式による判定ではなく、MediaModelで判定する
			bool rtn = (_mainViewModel.MediaElement != null) &&
				(_mainViewModel.MediaElement.IsPaused || _mainViewModel.MediaElement.IsPlaying ||
				IsPositionDraging);

			// For example, an element that is neither paused nor playing, with no drag under way,
			// gives false. A null MediaElement also gives false.
			return rtn;
		}

		/// <summary>
		/// Loaded 担当
		/// </summary>
		/// <since>16.0</since>
		public void Loaded(object sender)
		{
			// Requires sender to be a SeekBarSlider. Passing true as the last argument makes
			// MouseLeftButtonDown run even when the slider has already handled the event.
			SeekBar = sender as SeekBarSlider;

			// イベントではないので、どこかにコントロールのハンドラを作成して関連付けさせる処理
			SeekBar.AddHandler(UIElement.MouseLeftButtonDownEvent, new MouseButtonEventHandler(MouseLeftButtonDown), true);
		}

		/// <summary>
		/// シークバードラッグ開始
		/// </summary>
		/// <since>16.0</since>
		public void DragStarted(object sender)
		{
			// ドラック開始フレグを設定する
			IsPositionDraging = true;

			// 停止状態にする
			_mainViewModel.MediaElement.Pause();

			// The pause just above means playback is always paused for the duration of a drag.
			log.Debug("シークバーつまみ ドラッグ開始 " + _mainViewModel.MediaElement.Position);
		}

		/// <summary>
		/// シークバードラッグ完了
		/// </summary>
		/// <since>16.0</since>
		public void DragCompleted(object sender)
		{
			// 動画時間をシークバーの位置にする
			_mainViewModel.MediaElement.Position = TimeSpan.FromSeconds(SeekBar.Value);

			// ドラック完了フラグを設定する
			IsPositionDraging = false;

			// The play/pause button is switched first, so it matches the Play that follows.
			// Playback resumes after every drag, even if it was paused before.
			_mainViewModel.Media.PlayPauseButtonToPause();

			_mainViewModel.MediaElement.Play();

			log.Debug("シークバーつまみ ドラッグ完了 " + _mainViewModel.MediaElement.Position);
		}

		/// <since>16.0</since>
		public void MouseMove(object sender)
		{
			// The command parameter carries the pointer position as a Point; other parameter types
			// are ignored.
			if (sender is Point)
			{
				_mainViewModel.SeekTimeDisplay.ChangeSeekTime(sender, SeekBar);
			}
		}

		/// <since>16.0</since>
		public void MouseEnter(object sender)
		{
			if (sender is Point)
			{
				_mainViewModel.SeekTimeDisplay.ChangeSeekTime(sender, SeekBar);
			}

			// The time area is shown on enter even when no Point was passed.
			_mainViewModel.SeekTimeDisplay.SeekTimerAreaVisibility = Visibility.Visible;
		}

		/// <since>16.0</since>
		public void MouseLeave(object sender)
		{
			// Also called with null from a right-end click, to hide the time area before the item
			// changes.
			_mainViewModel.SeekTimeDisplay.SeekTimerAreaVisibility = Visibility.Collapsed;
		}



		/// <summary>
		/// シークバークリック
		/// </summary>
		private void MouseLeftButtonDown(object sender, MouseButtonEventArgs e)
		{
			// Clicks are ignored unless media is paused or playing, or a drag is under way.
			if (CanExecute(null) == false)
			{
				return;
			}
			// 画面でクリックした位置に応じて、動画時間でそこをシーク
			var pos = TimeSpan.FromSeconds(SeekBar.Value);
			// The slider Value in seconds is compared with Duration. A smaller value seeks there;
			// a value equal to or past Duration, such as the right end of the bar, moves to the
			// next item.
			if (pos < _mainViewModel.MediaElement.Duration)
			{
				// クリックした動画時間へ移動
				log.Debug("シークバークリック" + _mainViewModel.MediaElement.Position);
				_mainViewModel.MediaElement.Position = TimeSpan.FromSeconds(SeekBar.Value);
			}
			else
			{
				// 右端かつ最大値の場合、次の動画へ移動
				log.Debug("シークバー右端クリック");

				// 時間表示ウィンドウ非表示
				MouseLeave(null);

				// When no playable item follows the current one, playback stops through
				// Media.Stop; otherwise that item becomes the selected item.
				var item = _mainViewModel.GetPlayableAfterNow();
				if (item == null)
				{
					// 再生終了順序を考慮して、ストップにする
					_mainViewModel.Media.Stop(null);
					return;
				}

				log.Debug(String.Format("プレイリスト次へ index={0} Name={1}", item.Index, item.Name));
				// 現在アイテムの次へ
				_mainViewModel.SelectedPlaylistItem = item;
			}
		}
		#endregion

	}
}
