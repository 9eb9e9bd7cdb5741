/*
 * Backs the settings window: it shows the player version, closes the window through
 * MainViewModel's SettingButton, and drives the local-playlist toggle. The toggle's Loaded command
 * must run first, because it stores the ToggleButton and copies the saved IsUseLocalPlayList
 * setting into it; the click command then reads that button, saves the new setting and rebuilds or
 * clears the local playlist. Toggling has an effect only when MainViewModel is a
 * MainLocalViewModel.
 */
using System.Windows;
using System.Windows.Controls;
using System.Windows.Controls.Primitives;
using System.Windows.Interactivity;
using TORVATRA.Common;
using TORVATRA.Environment;
using TORVATRA.Error;
using TORVATRA.Log;
using TORVATRA.Player.Data;
using TORVATRA.Player.Silverlight.Settings;
using TORVATRA.Player.Silverlight.Model;

namespace TORVATRA.Player.Silverlight.ViewModel
{
    public class SettingViewModel : ViewModelBase
    {

        #region private static member

        private static readonly Logger log = new Logger(typeof(SettingViewModel));
        private static readonly ErrorCodesAndType _errorType = new ErrorCodesAndType(
                                            MajorCode.UI,
                                            MinorCode.SettingViewModel,
                                            ProcessType.UI_SETTING);

        #endregion

        private Command _windowCloseCommand;
        private Command _PlayListSettingToggleButtonLoadedCommand;
        private Command _clickPlayListSettingToggleButtonCommand;
        private MainViewModel _mainViewModel;
        private ToggleButton _playListSettingToggleButton;

        /// <summary>
        /// コンストラクタ
        /// </summary>
        public SettingViewModel(MainViewModel mainViewModel)
        {
            // Throws at once on a null MainViewModel, since every command and the version text go
            // through it.
            if (mainViewModel == null)
            {
                throw new ArgumentNullAssert("mainViewModel", 0, _errorType);
            }

            _mainViewModel = mainViewModel;

            // Both toggle commands are created here with no can-execute check; the close command
            // is built lazily in WindowCloseCommnad.
            _PlayListSettingToggleButtonLoadedCommand = new Command(PlayListSettingToggleButtonLoaded);
            _clickPlayListSettingToggleButtonCommand = new Command(ClickPlayListSettingToggleButton);
        }

        #region Web再生用のコマンドメソッドを定義

        /// <summary>プレイヤーのバージョン</summary>
        public string ApplicationVersion
        {
            get
            {
                // Joins the localized prefix, the running version from ServiceCode and the
                // localized suffix, in that order.
                string version = "";
                version += _mainViewModel.MessageResource.UI_Setting_VersionInfomation_Prefix;
                version += ServiceCode.Instance.ApplicationVersion;
                version += _mainViewModel.MessageResource.UI_Setting_VersionInfomation_Suffix;
                return version;
            }
        }

        public void PlayListSettingToggleButtonLoaded(object sender)
        {
            // The stored button is what ClickPlayListSettingToggleButton later reads IsChecked
            // from.
            _playListSettingToggleButton = sender as ToggleButton;
            _playListSettingToggleButton.IsChecked = EvteNorSettings.getInstance().IsUseLocalPlayList;
        }

        public void ClickPlayListSettingToggleButton(object sender)
        {
            if (_mainViewModel is MainLocalViewModel)
            {
                var vml = _mainViewModel as MainLocalViewModel;
                // IsChecked is a nullable bool: true turns the local playlist on and builds it,
                // false turns it off and clears it, and the indeterminate null state changes
                // nothing. In both branches the setting is saved before the playlist work, and the
                // same LocalPlaylist object is assigned back to Playlist afterwards.
                if (_playListSettingToggleButton.IsChecked == true)
                {
                    EvteNorSettings.getInstance().IsUseLocalPlayList = true;
                    vml.LocalPlaylist.MakePlaylist();
                    vml.Playlist = vml.LocalPlaylist;
                }
                else if (_playListSettingToggleButton.IsChecked == false)
                {
                    EvteNorSettings.getInstance().IsUseLocalPlayList = false;
                    vml.LocalPlaylist.ClearPlaylist();
                    vml.Playlist = vml.LocalPlaylist;
                }
            }
        }
        #endregion

        private void WindowClose(object sender=null)
        {
            log.Debug("設定画面閉じる");
            // Closing is delegated to MainViewModel's SettingButton.
            _mainViewModel.SettingButton.CloseSetting();
        }

        #region ICommand members

        public Command WindowCloseCommnad
        {
            get
            {
                if (this._windowCloseCommand == null)
                {
                    log.Debug("設定画面を閉じるコマンド初期化");
                    _windowCloseCommand = new Command(WindowClose, delegate (object o) { return true; });
                }
                return this._windowCloseCommand;
            }
        }

        public Command PlayListSettingToggleButtonLoadedCommand
        {
            get { return _PlayListSettingToggleButtonLoadedCommand; }
        }

        public Command ClickPlayListSettingToggleButtonCommand
        {
            get { return _clickPlayListSettingToggleButtonCommand; }
        }
        #endregion
    }
}
