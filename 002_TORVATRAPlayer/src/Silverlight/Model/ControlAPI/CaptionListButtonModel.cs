/*
 * Keeps the checked state of the caption list toggle button, starting unchecked, and notifies
 * bindings on each change.
 */
using TORVATRA.Common;
using TORVATRA.Error;
using TORVATRA.Player.Silverlight.ViewModel;

namespace TORVATRA.Player.Silverlight.Model.ControlAPI
{
	/// <summary>
	/// 字幕リストボタンの状態を担当
	/// </summary>
	public class CaptionListButtonModel : ViewModelBase
	{
		/// <summary>
		/// Error codes used when the constructor gets a null view model.
		/// </summary>
		private static ErrorCodesAndType _errorType = new ErrorCodesAndType(MajorCode.CONTROL, MinorCode.ZZZEMPTY, ProcessType.CaptionListViewModel);

		private MainViewModel _mainViewModel;

		public CaptionListButtonModel(MainViewModel mainViewModel)
		{
			if (mainViewModel == null) { throw new ArgumentNullAssert("mainViewModel", 0, _errorType); }
			_mainViewModel = mainViewModel;
			_isChecked = false;
		}

		/// <summary>
		/// bool? matches a toggle button's IsChecked, so the two can bind both ways; null is the
		/// indeterminate state.
		/// </summary>
		private bool? _isChecked;
		/// <summary>字幕リストを表示しているか</summary>
		public bool? IsChecked
		{
			get { return _isChecked; }
			// Notifies on every set, even when the value is unchanged.
			set { _isChecked = value; RaisePropertyChanged("IsChecked"); }
		}
	}
}
