/*
 * Sits between the bound volume UI and the media element. Volume reads the element's level,
 * falling back to the stored setting when there is no element, and writes it with a change
 * notification on the main view model. Mute remembers the current level and sets zero; Unmute
 * restores the remembered level. Raising the volume above zero unchecks the mute toggle, which is
 * captured by a Loaded command.
 */
using System.Windows.Controls.Primitives;
using TORVATRA.Common;
using TORVATRA.Error;
using TORVATRA.Log;
using TORVATRA.Player.Silverlight.Settings;
using TORVATRA.Player.Silverlight.ViewModel;

namespace TORVATRA.Player.Silverlight.Model.ControlAPI
{
	/// <summary>
	/// ボリューム操作を担当
	/// </summary>
	/// <since>16.0</since>
	public class VolumeModel
	{
		#region メンバーフィールド
		/// <summary>
		/// ログ
		/// </summary>
		private static Logger log = new Logger(typeof(VolumeModel));

		// プロセス分類
		private static ErrorCodesAndType _errorType = new ErrorCodesAndType(MajorCode.CONTROL, MinorCode.PMM, ProcessType.VALUME);

		// ミュートボタン
		private ToggleButton _muteToggleButton;

		// メインビューモデル
		private MainViewModel _mainViewModel;

		// ミュート実行前の音量を格納
		private double _beforeVolume;
		#endregion

		#region プロパティ
		public Command MuteToggleButtonLoadedCommand { get; private set; }

		public Command MuteCommand { get; private set; }

		public Command UnmuteCommand { get; private set; }

		/// <summary>
		/// ボリューム　getter Mediaelementのボリュームを設定する
		/// </summary>
		public double Volume
		{
			get
			{
				// Before any media element exists, the value comes from the stored setting.
				if (_mainViewModel.MediaElement == null)
				{
					// 未再生時はシステム設定のデフォルトを返す
					return EvteNorSettings.getInstance().Volume;
				}

				return _mainViewModel.MediaElement.Volume;
			}

			set
			{
				// Without a media element, writes are dropped and no notification is raised.
				if (_mainViewModel.MediaElement == null)
				{
					return;
				}

				_mainViewModel.MediaElement.Volume = value;

				// 音量バーによって、ミュートの操作をする
				if (_muteToggleButton != null && _mainViewModel.MediaElement.Volume > 0)
				{
					// Only unchecks; setting the volume to zero leaves the toggle as it was.
					_muteToggleButton.IsChecked = false;
				}

				// 変更を通知
				_mainViewModel.RaisePropertyChanged("Volume");
			}
		}
		#endregion

		#region コンストラクタ

		/// <summary>
		/// VolumeModelのコンストラクタ
		/// </summary>
		/// <since>16.0</since>
		/// <param name="mainViewModel">ビューモデル</param>
		public VolumeModel(MainViewModel mainViewModel)
		{
			if (null == mainViewModel)
			{
				throw new ArgumentNullAssert("mainViewModel", 0, _errorType);
			}

			_mainViewModel = mainViewModel;

			MuteToggleButtonLoadedCommand = new Command(MuteToggleButtonLoaded);

			// ミュート時処理
			MuteCommand = new Command(Mute);

			// ミュート解除時
			UnmuteCommand = new Command(Unmute);
		}
		#endregion

		#region メソッド

		#region private
		/// <summary>
		/// ボリュームボタンコントロール　Loaded担当
		/// </summary>
		/// <since>16.0</since>
		private void MuteToggleButtonLoaded(object sender)
		{
			// The toggle's first state follows Volume: 0 checks it, anything else unchecks it.
			_muteToggleButton = sender as ToggleButton;

			if (_muteToggleButton != null)
			{
				// mainViewModel.MediaElement.Volume(mediaElementの音量)が０の場合 true にする。
				// その他のケース false にする
				_muteToggleButton.IsChecked = (Volume == 0);
			}
		}

		/// <summary>
		/// ボリューム　mute担当
		/// </summary>
		/// <since>16.0</since>
		private void Mute(object sender)
		{
			// _beforeVolume starts at 0, so Unmute before any Mute sets the volume to 0.
			_beforeVolume = Volume;
			Volume = 0;

			log.Debug("ミュート 音量=" + _beforeVolume);
		}

		/// <summary>
		/// ボリューム　Unmute担当
		/// </summary>
		/// <since>16.0</since>
		private void Unmute(object sender)
		{
			// Restores whatever level the last Mute recorded.
			Volume = _beforeVolume;
			log.Debug("ミュート解除 音量" + _beforeVolume);
		}
		#endregion

		#endregion
	}
}
