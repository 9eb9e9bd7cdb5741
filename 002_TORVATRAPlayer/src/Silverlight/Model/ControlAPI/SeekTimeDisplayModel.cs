/*
 * Feeds the hover time label over the seek bar. ChangeSeekTime turns a mouse Point into an
 * hh:mm:ss string, clamped to the media duration, and moves the label's Grid to follow the
 * pointer. SeekTime and SeekTimerAreaVisibility raise change notifications for binding. The Grid
 * is captured by the Loaded command, and the label starts hidden.
 */
using System;
using System.Windows;
using System.Windows.Controls;
using TORVATRA.Common;
using TORVATRA.Log;
using TORVATRA.Error;
using TORVATRA.Player.SmoothStreaming;
using TORVATRA.Player.Silverlight.Control;
using TORVATRA.Player.ViewModel;

namespace TORVATRA.Player.Silverlight.Model.ControlAPI
{
	/// <summary>
	/// シークタイム表示を担当
	/// </summary>
	/// <since>16.0</since>
	public class SeekTimeDisplayModel : ViewModelBase
	{
		#region メンバーフィールド
		/// <summary>
		/// ログ
		/// </summary>
		private static Logger log = new Logger(typeof(SeekTimeDisplayModel));

		// プロセス分類
		private static ErrorCodesAndType _errorType = new ErrorCodesAndType(MajorCode.CONTROL, MinorCode.PMM, ProcessType.SEEKTIMEDISPLAY);

		// 表示状態
		private Visibility _SeekTimerAreaVisibility;

		// メインビューモデル
		private IMainViewModel _mainViewModel;

		// 時間ウィンドウのGridを持つ変数
		private Grid _grid;

		// シークタイムの文字列
		private string _seekTime = "00:00:00";
		#endregion

		#region プロパティ
		/// <summary>
		/// Starts at 00:00:00; every set raises PropertyChanged, even when the value is unchanged.
		/// </summary>
		public string SeekTime
		{
			get
			{
				return _seekTime;
			}

			set
			{
				_seekTime = value;
				RaisePropertyChanged("SeekTime");
			}
		}

		public Command LoadedCommand { get; private set; }

		/// <summary>
		/// Set to Collapsed in the constructor and toggled by the seek bar's enter and leave
		/// commands.
		/// </summary>
		public Visibility SeekTimerAreaVisibility
		{
			get
			{
				return _SeekTimerAreaVisibility;
			}

			set
			{
				_SeekTimerAreaVisibility = value;
				RaisePropertyChanged("SeekTimerAreaVisibility");
			}
		}
		#endregion

		#region コンストラクタ

		/// <summary>
		/// SeekTimeDisplayModelのコンストラクタ
		/// </summary>
		/// <since>16.0</since>
		/// <param name="mainViewModel">メインビューモデル</param>
		public SeekTimeDisplayModel(IMainViewModel mainViewModel)
		{
			if (null == mainViewModel)
			{
				throw new ArgumentNullAssert("mainViewModel", 0, _errorType);
			}

			// メインビューモデルのインスタンスを保持
			_mainViewModel = mainViewModel;

			// 表示状態を非表示にする
			SeekTimerAreaVisibility = Visibility.Collapsed;

			// 時間ウィンドウの 時間表示 志保無＾ンをインジェクション
			LoadedCommand = new Command(Loaded);
		}
		#endregion

		#region メソッド
		/// <summary>
		/// Returns early unless sender is a Point and a seek bar is given. _grid must already be
		/// captured by Loaded, because its Margin is used without a check.
		/// </summary>
		public void ChangeSeekTime(object sender, SeekBarSlider seekBar)
		{
			if (sender is Point == false)
			{
				return;
			}

			if (seekBar == null)
			{
				return;
			}

			Point p = (Point)sender;

			// シークバー　value から シークバーのつまみが上にある場合 つまみがある位置を TimeSpan にして返す
			TimeSpan timeSpan;

			double mouseOverPosition;

			// When this returns true, its out value is the time under the pointer in seconds;
			// otherwise the slider's current Value is used.
			if (seekBar.getPositionFromMouseX(p.X, out mouseOverPosition))
			{
				timeSpan = TimeSpan.FromSeconds(mouseOverPosition);
			}
			else
			{
				// シークバーのつまみ外なら Value の値
				timeSpan = TimeSpan.FromSeconds(seekBar.Value);
			}

			IMediaElementManager mediaElementManager;
			try
			{
				mediaElementManager = _mainViewModel.MediaElement;

				// Shows zero for a negative time, a missing media manager, media still opening, or
				// media that is neither playing nor paused.
				if (timeSpan < TimeSpan.Parse("00:00:00") ||
					mediaElementManager == null ||
					 mediaElementManager.IsOpening == true ||
				   ((mediaElementManager.IsPlaying == false)
				&& (mediaElementManager.IsPaused == false)))
				{
					SeekTime = "00:00:00";
				}

				else if (timeSpan > mediaElementManager.Duration)
				{
					// 最大値の場合は、動画時間を表示する
					TimeSpan tempDt = mediaElementManager.Duration;
					// Times past Duration are clamped to it; for example, 3725 s hovered over a
					// 3600 s clip shows 01:00:00. The hh format drops whole days.
					SeekTime = tempDt.ToString(@"hh\:mm\:ss");
				}
				else
				{
					SeekTime = timeSpan.ToString(@"hh\:mm\:ss");
				}
			}
			catch (System.InvalidOperationException)
			{
				// エラーが起きたとしても、何もしない
			}
			// The label still moves when an InvalidOperationException kept the old text. Its left
			// margin becomes pointer X minus 8 while the other sides are kept; for example, X =
			// 200 gives 192.
			Thickness g = _grid.Margin;

			Thickness f = new Thickness(g.Left, _grid.Margin.Top, _grid.Margin.Right, _grid.Margin.Bottom);

			// gの位置
			f.Left = p.X - 8;

			_grid.Margin = f;
		}

		/// <summary>
		/// If sender is not the Grid, _grid stays null.
		/// </summary>
		public void Loaded(object sender)
		{
			_grid = sender as Grid;
		}




		#endregion
	}

}
