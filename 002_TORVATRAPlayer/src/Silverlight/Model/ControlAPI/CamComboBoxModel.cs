/*
 * Backs the camera selection. The choices come from the main view model's CamList, and the
 * selected camera and its name are read from MainViewModel.PlayInfo. Choosing another camera
 * writes it into both the selected playlist item and PlayInfo. Renew should follow a change to the
 * camera list; it notifies all three bound properties, because each of them reads that shared
 * state.
 */
using System.Collections.Generic;
using System.Linq;
using TORVATRA.Common;
using TORVATRA.Player.Data.WWW;
using TORVATRA.Player.Silverlight.ViewModel;

namespace TORVATRA.Player.Silverlight.Model.ControlAPI
{
	/// <summary>
	/// LOD Live のカメラ選択の候補と、選択中のカメラ名を担当
	/// </summary>
	public class CamComboBoxModel : ViewModelBase
	{
		private MainViewModel _mainViewModel;

		public CamComboBoxModel(MainViewModel mainViewModel)
		{
			_mainViewModel = mainViewModel;
			// Starts as an empty list rather than null, so bindings see no choices before Renew.
			CamItems = new List<LODLiveStageInfo>();
		}

		/// <summary>選べるカメラの公演情報</summary>
		public IList<LODLiveStageInfo> CamItems { get; private set; }

		/// <summary>選択中のカメラの表示名</summary>
		public string DisplaySelectedName
		{
			get
			{
				var info = _mainViewModel.PlayInfo as LODLiveStageInfo;
				// Empty text when PlayInfo is not a camera stage.
				return info == null ? "" : info.CamName;
			}
		}

		/// <summary>
		/// 再生中のカメラ。別のカメラを選ぶと、そのカメラの再生情報で再生し直します。
		/// </summary>
		public LODLiveStageInfo SelectedCam
		{
			get { return _mainViewModel.PlayInfo as LODLiveStageInfo; }
			set
			{
				// Nothing changes without a selected playlist item, because the choice is stored
				// there as well.
				if (value == null || value == SelectedCam || _mainViewModel.SelectedPlaylistItem == null) return;
				// The playlist item gets the camera before PlayInfo is replaced.
				_mainViewModel.SelectedPlaylistItem.PlayInfo = value;
				_mainViewModel.PlayInfo = value;
			}
		}

		/// <summary>カメラの一覧から候補を作り直します。</summary>
		public void Renew()
		{
			// Entries of any other type in CamList are dropped.
			CamItems = _mainViewModel.CamList.OfType<LODLiveStageInfo>().ToList();
			RaisePropertyChanged("CamItems");
			// The name and the selection both derive from PlayInfo, so they are re-announced
			// together with the list.
			RaisePropertyChanged("DisplaySelectedName");
			RaisePropertyChanged("SelectedCam");
		}
	}
}
