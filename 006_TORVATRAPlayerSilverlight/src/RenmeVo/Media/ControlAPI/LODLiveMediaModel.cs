/*
 * Media lifecycle model for live LOD playback in the browser player, layered on the shared browser
 * media model. When media is loaded, it may show a pending update notice saved for this
 * application version, then requests fresh player information and defers to the base. When media
 * opens, it resets the LOD license retry counter, so a later license error starts retrying from
 * the first URL. Media state changes start or stop the main view's loading animation directly.
 */
using System;
using TORVATRA.Player.Silverlight.ViewModel;
using TORVATRA.Log;
using TORVATRA.Common;
using TORVATRA.Error;
using TORVATRA.Player.Silverlight.Setting;
using TORVATRA.Util;
using TORVATRA.Player.Data.Local;
using TORVATRA.Player.Silverlight.Settings;
using TORVATRA.Environment;
using TORVATRA.Player.Silverlight.Model.WebAPI;
using TORVATRA.Player.Data;
using System.Windows;
using System.Net.Sockets;
using TORVATRA.Player.Data.WWW;
using TORVATRA.Player.Model.WebAPI;
using TORVATRA.File;
using TORVATRA.Player.Silverlight.Model.ControlAPI;
using TORVATRA.Player.Silverlight.RenmeVo.Settings;

namespace TORVATRA.Player.Silverlight.RenmeVo.Media.ControlAPI
{
    /// <summary>
    /// LOD Live用
    /// メディア初期化、切り離し中にAPIで実行されるモデルクラス
    /// </summary>
    public class LODLiveMediaModel : MediaBrowserModel
    {
        /// <summary>
        /// ロガー
        /// </summary>
        private static Logger log = new Logger(typeof(LODLiveMediaModel));

        /// <summary>
        /// エラー種類
        /// </summary>
        private static ErrorCodesAndType _errorType = new ErrorCodesAndType(MajorCode.Controler, MinorCode.DataBinding, ProcessType.Mediaset);

        /// <summary>
        /// メインビューモデル
        /// </summary>
        private MainBrowserViewModel _mainViewModel = null;

        /// <summary>
        /// コンストラクタ
        /// </summary>
        /// <param name="mainViewModel">メインビューモデル</param>
        public LODLiveMediaModel(MainBrowserViewModel mainViewModel) : base(mainViewModel)
        {
            // The view model is kept here as well as in the base, so the overrides can reach
            // browser-specific members such as the animation and the information window.
            _mainViewModel = mainViewModel;
        }

        /// <summary>
        /// メディアロード
        /// </summary>
        /// <param name="parameter">引数</param>
        protected override void MediaLoaded(object parameter)
        {
            // The saved player information is JSON. A null, empty or whitespace value skips the
            // notice check entirely.
            string json = EvteNorSettings.getInstance().LocalPlayerInfo;
            if (!string.IsNullOrWhiteSpace(json))
            {
                string version = EvteNorSettings.getInstance().LocalPlayerInfoSetVersion;
                if (ServiceCode.Instance.ApplicationVersion.Equals(version))
                {
                    LocalPlayerInfo info = new LocalPlayerInfo(json);
                    if (info.updateMust)
                    {
                        _mainViewModel.ShowInformationWindow(info);
                    }
                }
                // The saved version is cleared whether it matched or not, so the notice check
                // fails on every later load until the version is saved again.
                EvteNorSettings.getInstance().LocalPlayerInfoSetVersion = null;
            }

            // A fresh player information request is started on every media load, before the base
            // handling runs.
            new GetPlayerInfoModel(_mainViewModel).execute();

            // The base load handling runs last, after the notice check and the information
            // request.
            base.MediaLoaded(parameter);
        }

        /// <summary>
        /// プレイヤの準備ができる段階になったら呼び出される
        /// (実際にメディアの再生は開始されない、まだロードしていないため)
        /// </summary>
        /// <param name="parameter"></param>
        protected override void MediaOpened(object parameter)
        {
            // The cast yields null when the current license settings are not the LOD kind, and
            // then nothing is reset.
            LicenseProcessLODSettings lod = _mainViewModel.LicenseProcessSettings as LicenseProcessLODSettings;
            if (lod != null)
            {
                // Resetting on a successful open means a later license error begins a new round of
                // retries.
                lod.ClearRetryCount();
            }
            base.MediaOpened(parameter);
        }

        /// <summary>
        /// プレイヤの状態が変更された
        /// </summary>
        /// <param name="parameter"></param>
        protected override void CurrentStateChanged(object parameter)
        {
            // Buffering, Opening, Individualizing and AcquiringLicense start the animation with
            // the current state. Closed, Paused, Playing and Stopped stop it. Any other state
            // leaves the animation as it is.
            switch ((System.Windows.Media.MediaElementState)MediaElement.CurrentState)
            {
                case System.Windows.Media.MediaElementState.Buffering:
                    _mainViewModel.Animation.Start(MediaElement.CurrentState);
                    break;
                case System.Windows.Media.MediaElementState.Closed:
                    _mainViewModel.Animation.Stop();
                    break;
                case System.Windows.Media.MediaElementState.Opening:
                    _mainViewModel.Animation.Start(MediaElement.CurrentState);
                    break;
                case System.Windows.Media.MediaElementState.Paused:
                    _mainViewModel.Animation.Stop();
                    break;
                case System.Windows.Media.MediaElementState.Playing:
                    _mainViewModel.Animation.Stop();
                    break;
                case System.Windows.Media.MediaElementState.Stopped:
                    _mainViewModel.Animation.Stop();
                    break;
                case System.Windows.Media.MediaElementState.Individualizing:
                    _mainViewModel.Animation.Start(MediaElement.CurrentState);
                    break;
                case System.Windows.Media.MediaElementState.AcquiringLicense:
                    _mainViewModel.Animation.Start(MediaElement.CurrentState);
                    break;
            }
        }

    }
}
