/*
 * Holds the bitrate choices for a combo box and switches playback to the one the user picks. Renew
 * rebuilds BitrateItems from the main view model's PlayInfo, and SelectedBitrate reads the playing
 * URI from that same PlayInfo. Setting a different bitrate records the media position, saves the
 * bitrate in settings, swaps PlayInfo.SelectPlayUri and asks the media element to change URL.
 * BeforeChangeMediaPosition therefore holds the position from before the latest switch.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using TORVATRA.Common;
using TORVATRA.Error;
using TORVATRA.Player.Data.WWW;
using TORVATRA.Player.Silverlight.Settings;
using TORVATRA.Player.Silverlight.ViewModel;

namespace TORVATRA.Player.Silverlight.Model.ControlAPI
{
	/// <summary>
	/// ビットレート選択の候補と、ビットレート変更前の再生位置を担当
	/// </summary>
	public class BitrateComboBoxModel : ViewModelBase
	{
		/// <summary>
		/// Error codes used when the constructor gets a null view model.
		/// </summary>
		private static ErrorCodesAndType _errorType = new ErrorCodesAndType(MajorCode.CONTROL, MinorCode.ZZZEMPTY, ProcessType.BitrateComboBoxModel);

		private MainBrowserViewModel _mainViewModel;

		public BitrateComboBoxModel(MainBrowserViewModel mainViewModel)
		{
			if (mainViewModel == null) { throw new ArgumentNullAssert("mainViewModel", 0, _errorType); }
			_mainViewModel = mainViewModel;
		}

		/// <summary>選べるビットレートの再生URI（高い順。無ければ null）</summary>
		public IList<StreamingPlayUri> BitrateItems { get; set; }

		/// <summary>ビットレート変更前の再生位置（変更していなければ 0）</summary>
		public TimeSpan BeforeChangeMediaPosition { get; set; }

		/// <summary>
		/// 再生中のビットレートの再生URI。別のものを選ぶと再生位置を覚え、前回選択ビットレートとして保存し、そのURIで再生し直します。
		/// </summary>
		public StreamingPlayUri SelectedBitrate
		{
			get { return _mainViewModel.PlayInfo == null ? null : _mainViewModel.PlayInfo.SelectPlayUri as StreamingPlayUri; }
			set
			{
				// A null value, the URI already playing, or no media element leaves everything
				// unchanged.
				if (value == null || value == SelectedBitrate || _mainViewModel.MediaElement == null) return;
				// Read before SelectPlayUri and ChangePlayUrl run, so it is the position in the
				// stream being left.
				BeforeChangeMediaPosition = _mainViewModel.MediaElement.Position;
				EvteNorSettings.getInstance().LastSelectedBitrate = value.Bitrate;
				_mainViewModel.PlayInfo.SelectPlayUri = value;
				_mainViewModel.MediaElement.ChangePlayUrl();
			}
		}

		/// <summary>選択中の再生情報から候補を作り直します。</summary>
		public void Renew()
		{
			var info = _mainViewModel.PlayInfo;
			// Only streaming URIs are kept, sorted highest first: bitrates 800, 1500 and 300
			// become 1500, 800, 300. With no PlayInfo the list is null.
			BitrateItems = info == null ? null : info.PlayUris.OfType<StreamingPlayUri>().OrderByDescending(n => n.Bitrate).ToList();
			// Raised by hand because the auto-property does not notify on its own.
			RaisePropertyChanged("BitrateItems");
		}
	}
}
