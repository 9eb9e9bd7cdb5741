/*
 * Formats the playing bitrate and the maximum bitrate as one text for display, and notifies
 * bindings when it changes. The text stays empty until ChangeBitrate is first called.
 */
using TORVATRA.Common;
using TORVATRA.Error;
using TORVATRA.Player.Silverlight.ViewModel;

namespace TORVATRA.Player.Silverlight.Model.ControlAPI
{
	/// <summary>
	/// 再生中のビットレート表示を担当
	/// </summary>
	public class BitrateDisplayModel : ViewModelBase
	{
		/// <summary>
		/// Error codes used when the constructor gets a null view model.
		/// </summary>
		private static ErrorCodesAndType _errorType = new ErrorCodesAndType(MajorCode.CONTROL, MinorCode.ZZZEMPTY, ProcessType.BitrateComboBoxModel);

		private MainBrowserViewModel _mainViewModel;

		public BitrateDisplayModel(MainBrowserViewModel mainViewModel)
		{
			if (mainViewModel == null) { throw new ArgumentNullAssert("mainViewModel", 0, _errorType); }
			_mainViewModel = mainViewModel;
			// Starts empty so a binding shows nothing before the first bitrate report.
			DisplayBitrate = "";
		}

		/// <summary>表示するビットレート（例 "800/1500kbps"）</summary>
		public string DisplayBitrate { get; private set; }

		/// <summary>
		/// 再生中のビットレートが変わった時に表示を変えます。
		/// </summary>
		/// <param name="maxRate">使用可能な最大ビットレート（kbps）</param>
		/// <param name="bitrate">再生中のビットレート（kbps）</param>
		public void ChangeBitrate(int maxRate, int bitrate)
		{
			// The playing rate comes first: ChangeBitrate(1500, 800) gives "800/1500kbps".
			DisplayBitrate = string.Format("{0}/{1}kbps", bitrate, maxRate);
			RaisePropertyChanged("DisplayBitrate");
		}
	}
}
