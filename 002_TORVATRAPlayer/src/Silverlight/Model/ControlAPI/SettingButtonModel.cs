/*
 * Tracks the settings toggle button. The button is captured by a Loaded command, a click closes
 * the playlist, and CloseSetting unchecks the button so other models can close the settings panel.
 */
using System.Windows.Controls.Primitives;
using TORVATRA.Common;
using TORVATRA.Error;
using TORVATRA.Log;
using TORVATRA.Player.Silverlight.ViewModel;

namespace TORVATRA.Player.Silverlight.Model.ControlAPI
{
	/// <summary>
	/// 設定ボタンの操作を担当
	/// </summary>
	/// <since>16.0</since>
	public class SettingButtonModel
	{
		#region メンバーフィールド
		/// <summary>
		/// ログ
		/// </summary>
		private static Logger log = new Logger(typeof(SettingButtonModel));

		/// <summary>
		/// プロセス分類
		/// </summary>
		private static ErrorCodesAndType _errorType = new ErrorCodesAndType(MajorCode.CONTROL, MinorCode.ZZZEMPTY, ProcessType.DISPLAYSETTING);

		/// <summary>
		/// メインビューモデル
		/// </summary>
		private MainViewModel _mainViewModel;

		/// <summary>
		/// 設定ボタン
		/// </summary>
		private ToggleButton _settingToggleButton;
		#endregion

		#region プロパティ
		/// <summary>
		/// Bound to the button's Loaded event; until it runs, _settingToggleButton is null.
		/// </summary>
		public Command SettingToggleButtonLoadedCommand { get; private set; }

		public Command ClickSettingToggleButtonCommand { get; private set; }

		/// <summary>
		/// 設定ボタンの状態
		///  IsChecked=true ： チェックがある状態（設定表示されている状態）
		///  IsChecked=false： チェックが無い状態（設定表示されていない状態）
		/// </summary>
		/// <since>16.0</since>
		public bool? IsChecked
		{
			get
			{
				// Reads the button directly, so the Loaded command must have run first.
				return _settingToggleButton.IsChecked;
			}
		}
		#endregion

		#region コンストラクタ

		/// <summary>
		/// 設定ボタンの動作実装クラス
		/// </summary>
		/// <since>16.0</since>
		/// <param name="mainViewModel">メインビューモデル</param>
		public SettingButtonModel(MainViewModel mainViewModel)
		{
			if (null == mainViewModel)
			{
				throw new ArgumentNullAssert("mainViewModel", 0, _errorType);
			}

			// メインビューモデルのインスタンスを保持
			_mainViewModel = mainViewModel;

			// メソッドの初期化
			SettingToggleButtonLoadedCommand = new Command(SettingToggleButtonLoaded);
			ClickSettingToggleButtonCommand = new Command(ClickSettingToggleButton);
		}
		#endregion

		#region メソッド
		/// <summary>
		/// A sender that is not a ToggleButton leaves the field null.
		/// </summary>
		private void SettingToggleButtonLoaded(object sender)
		{
			_settingToggleButton = sender as ToggleButton;
		}

		/// <summary>
		/// Keeps the two panels apart: a click here closes the playlist, and a playlist click
		/// closes settings on the local player.
		/// </summary>
		private void ClickSettingToggleButton(object sender)
		{
			_mainViewModel.PlayListButton.ClosePlayList();
		}

		public void CloseSetting()
		{
			// Needs the button to have loaded. It is called from OpenFileModel.InitializeDisplay
			// and from playlist clicks.
			_settingToggleButton.IsChecked = false;
		}
		#endregion
	}
}
