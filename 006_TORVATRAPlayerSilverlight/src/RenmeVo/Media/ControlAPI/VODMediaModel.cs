/*
 * Media lifecycle model for LOD and pay-per-view on-demand playback in the browser player. When
 * media is loaded, it checks for a saved update notice matching this application version, clears
 * the saved version, starts a player information request and then defers to the base. Stopping
 * delegates to the base and then empties the title, so no stale title stays on screen after
 * playback stops.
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

namespace TORVATRA.Player.Silverlight.RenmeVo.Media.ControlAPI
{
    /// <summary>
    /// LOD と PPVオンデマンド用
    /// メディア初期化、切り離し中にAPIで実行されるモデルクラス
    /// </summary>
    public class VODMediaModel : MediaBrowserModel
    {
        /// <summary>
        /// ロガー
        /// </summary>
        private static Logger log = new Logger(typeof(VODMediaModel));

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
        public VODMediaModel(MainBrowserViewModel mainViewModel) : base(mainViewModel)
        {
            _mainViewModel = mainViewModel;
        }

        /// <summary>
        /// メディアロード
        /// </summary>
        /// <param name="parameter">引数</param>
        protected override void MediaLoaded(object parameter)
        {
            // A blank saved JSON value skips the notice check, and the saved version is then left
            // untouched.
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
                // The saved version is cleared after any non-blank check, so the notice can appear
                // at most once for each saved version.
                EvteNorSettings.getInstance().LocalPlayerInfoSetVersion = null;
            }

            // The player information request goes out on every load, before the base load
            // handling.
            new GetPlayerInfoModel(_mainViewModel).execute();

            base.MediaLoaded(parameter);
        }

        public override void Stop(object obj = null)
        {
            // The base stop runs first, and the title is cleared afterwards.
            base.Stop(obj);

            // タイトルを初期化
            base.Title = "";
        }
    }
}
