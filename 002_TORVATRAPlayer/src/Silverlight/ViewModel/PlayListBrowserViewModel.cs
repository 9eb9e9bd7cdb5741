/*
 * Reuses all the playlist behaviour of PlayListViewModel but pins the chapter panel's visibility
 * to Collapsed, so chapter features never show through this view model.
 */
using System.Windows;
using System.Windows.Threading;
using TORVATRA.Common;
using TORVATRA.Error;
using TORVATRA.Log;
using TORVATRA.Player.Data;
using TORVATRA.Player.Silverlight.Model;
using TORVATRA.Player.Silverlight.Model.ControlAPI;
using TORVATRA.Player.Data.WWW;
using System.Windows.Controls;

namespace TORVATRA.Player.Silverlight.ViewModel
{
    public class PlayListBrowserViewModel : PlayListViewModel
    {
        #region private static member

        private static readonly ErrorCodesAndType _errorType = new ErrorCodesAndType(
                                            MajorCode.UI,
                                            MinorCode.PlayListViewModelOnline,
                                            ProcessType.UI_PLAYER);

        #endregion

        /// <summary>
        /// チャプターはオフライン限定のため、常に無効にする。
        /// そのためこのメソッドでVisibleに設定することはしない。
        /// そのためにオーバーライドしている。
        /// </summary>
        public override Visibility ChapterVisibility
        {
            // Only the getter is overridden, so the inherited setter still stores the value and
            // raises ChapterVisibility, yet every read returns Collapsed, even after the base
            // PlayList setter assigns Visible out of browser.
            get
            {
                return Visibility.Collapsed;
            }
        }

        public PlayListBrowserViewModel(MainViewModel mainViewModel)
            : base(mainViewModel)
        {

        }
    }
}
