/*
 * Extends the browser view model by replacing its media model and its camera-selection model with
 * live-specific ones, each built with this view model as its owner.
 */
using System.Windows;
using TORVATRA.Player.Setting;
using TORVATRA.Player.Settings;
using TORVATRA.Player.Silverlight.Model.ControlAPI;
using TORVATRA.Player.Silverlight.RenmeVo.Media.ControlAPI;
using TORVATRA.Player.Silverlight.ViewModel;

namespace TORVATRA.Player.Silverlight.RenmeVo.ViewModel
{
    /// <summary>
    /// LOD ライブのビューモデル。ブラウザ版のビューモデルに、LOD ライブ用のメディアモデルとカメラ選択を加えます。
    /// 初期設定はサーバーから取得済みの InitParams を使います。
    /// </summary>
    public class LODLiveBrowserViewModel : MainBrowserViewModel
    {
        private LODLiveMediaModel _mediaModel;
        private CamComboBoxModel _camComboBoxModel;

        public LODLiveBrowserViewModel(System.Windows.Controls.Control control, IWebServerSettings webserverSettings, ILicenseProcessSettings licenseProcessSettings)
            : base(control, webserverSettings, licenseProcessSettings, null)
        {
            _mediaModel = new LODLiveMediaModel(this);
            _camComboBoxModel = new CamComboBoxModel(this);
        }

        /// <summary>メディア プレーヤーモデル（LOD ライブ用）</summary>
        public override MediaModel Media
        {
            // Each read returns the same instance, which was created once in the constructor.
            get { return _mediaModel; }
        }

        /// <summary>カメラ選択のモデル</summary>
        public override CamComboBoxModel CamComboBox
        {
            get { return _camComboBoxModel; }
        }
    }
}
