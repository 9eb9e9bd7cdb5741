/*
 * Wraps the playlist toggle button. The button is captured by a Loaded command, and IsChecked
 * reads its state, giving false until it has loaded. ClosePlayList unchecks it. A click closes the
 * settings panel on the local player and re-raises SelectedItem on the playlist context.
 */
using System.Windows.Controls.Primitives;
using TORVATRA.Common;
using TORVATRA.Error;
using TORVATRA.Log;
using TORVATRA.Player.Silverlight.ViewModel;

namespace TORVATRA.Player.Silverlight.Model.ControlAPI
{
	/// <summary>
	/// プレイリストボタンの操作を担当
	/// </summary>
	/// <since>16.0</since>
	public class PlayListButtonModel
	{
		#region メンバーフィールド
		/// <summary>
		/// ログ
		/// </summary>
		private static Logger log = new Logger(typeof(PlayListButtonModel));

		/// <summary>
		/// プロセス分類
		/// </summary>
		private static ErrorCodesAndType _errorType = new ErrorCodesAndType(MajorCode.CONTROL, MinorCode.PMM, ProcessType.PLAYLISTBUTTON);

		/// <summary>
		/// メインビューモデル
		/// </summary>
		private MainViewModel _mainViewModel;


		/// <summary>
		/// プレイリストボタン
		/// </summary>
		private ToggleButton _playListToggleButton;
		#endregion

		#region プロパティ
		/// <summary>
		/// Bound to the button's Loaded event; until it runs, _playListToggleButton is null.
		/// </summary>
		public Command PlayListToggleButtonLoadedCommand { get; private set; }

		public Command ClickPlayListToggleButtonCommand { get; private set; }

		/// <summary>
		/// プレイリストボタンの状態
		///  IsChecked=true ： チェックがある状態（プレイリスト表示されている状態）
		///  IsChecked=false： チェックが無い状態（プレイリスト表示されていない状態）
		/// </summary>
		/// <since>16.0</since>
		public bool? IsChecked
		{
			get
			{
				if (_playListToggleButton != null)
				{
					return _playListToggleButton.IsChecked;
				}
				else
				{
					return false;
				}
			}
		}
		#endregion

		#region コンストラクタ

		/// <summary>
		/// プレイリストボタンの動作実装クラス
		/// </summary>
		/// <since>16.0</since>
		/// <param name="mainViewModel">メインビューモデル</param>
		public PlayListButtonModel(MainViewModel mainViewModel)
		{
			if (null == mainViewModel)
			{
				throw new ArgumentNullAssert("mainViewModel", 0, _errorType);
			}

			// メインビューモデルのインスタンスを保持
			_mainViewModel = mainViewModel;

			// メソッドの初期化
			PlayListToggleButtonLoadedCommand = new Command(PlayListToggleButtonLoaded);
			ClickPlayListToggleButtonCommand = new Command(ClickPlayListToggleButton);
		}
		#endregion

		#region メソッド
		/// <summary>
		/// A sender that is not a ToggleButton leaves the field null. IsChecked then reports false
		/// and ClosePlayList does nothing.
		/// </summary>
		private void PlayListToggleButtonLoaded(object sender)
		{
			_playListToggleButton = sender as ToggleButton;
		}

		private void ClickPlayListToggleButton(object sender)
		{
			// Only a MainLocalViewModel exposes a settings button, so on other view models the
			// close step is skipped.
			MainLocalViewModel localMainViewModel = _mainViewModel as MainLocalViewModel;

			// プレイリスト表示時、設定ボタンは非表示にする
			if (localMainViewModel != null)
			{
				localMainViewModel.SettingButton.CloseSetting();
			}

			// 選択中の行をセンターに
			_mainViewModel.PlayListContext.RaisePropertyChanged("SelectedItem");
		}

		/// <summary>
		/// Does nothing while the toggle button has not loaded.
		/// </summary>
		public void ClosePlayList()
		{
			if (_playListToggleButton != null)
			{
				_playListToggleButton.IsChecked = false;
			}
		}
		#endregion
	}
}
