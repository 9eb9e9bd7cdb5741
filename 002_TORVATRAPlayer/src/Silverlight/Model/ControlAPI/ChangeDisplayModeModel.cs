/*
 * Switches the Silverlight plug-in between full screen and normal display, and sizes the window or
 * the page's player to the video's natural size. IsFullScreen reads the plug-in's own state, so
 * its setter toggles only when the requested value differs, and ChangeDisplayMode raises the
 * notification after each toggle. Both resize methods get the video through OpenVideo and do
 * nothing when it returns null.
 */
using System.Windows;
using System.Windows.Browser;
using TORVATRA.Common;
using TORVATRA.Error;
using TORVATRA.Log;
using TORVATRA.Player.SmoothStreaming;
using TORVATRA.Player.Silverlight.ViewModel;

namespace TORVATRA.Player.Silverlight.Model.ControlAPI
{
	/// <summary>
	/// フルスクリーン切り替えと、動画に合わせたウィンドウサイズ変更を担当
	/// </summary>
	public class ChangeDisplayModeModel : ViewModelBase
	{
		private static Logger log = new Logger(typeof(ChangeDisplayModeModel));
		/// <summary>
		/// Error codes used when the constructor gets a null view model.
		/// </summary>
		private static ErrorCodesAndType _errorType = new ErrorCodesAndType(MajorCode.CONTROL, MinorCode.ZZZEMPTY, ProcessType.DISPLAYSETTING);

		private MainViewModel _mainViewModel;

		public ChangeDisplayModeModel(MainViewModel mainViewModel)
		{
			if (mainViewModel == null) { throw new ArgumentNullAssert("mainViewModel", 0, _errorType); }
			_mainViewModel = mainViewModel;
		}

		/// <summary>全画面か（全画面ボタンのチェック）。ボタンで変わると切り替えます。</summary>
		public bool IsFullScreen
		{
			get { return Application.Current.Host.Content.IsFullScreen; }
			// Toggling rather than assigning routes button changes through ChangeDisplayMode;
			// setting the current value does nothing.
			set { if (value != IsFullScreen) ChangeDisplayMode(); }
		}

		/// <summary>フルスクリーンと通常表示を切り替えます。</summary>
		public void ChangeDisplayMode(object sender = null)
		{
			var content = Application.Current.Host.Content;
			// Silverlight honours a switch into full screen only from a user-initiated event such
			// as a click.
			content.IsFullScreen = !content.IsFullScreen;
			log.Debug("表示モード変更 fullscreen=" + content.IsFullScreen);
			// Raised after the switch, so bindings read the new state.
			RaisePropertyChanged("IsFullScreen");
		}

		/// <summary>ブラウザ外実行時、ウィンドウを動画の本来のサイズにします。</summary>
		public void ChangeWindowsSize()
		{
			var media = OpenVideo();
			if (media == null) return;
			// The window takes the video's natural pixel size, for example 1280 by 720.
			Application.Current.MainWindow.Width = media.NaturalVideoWidth;
			Application.Current.MainWindow.Height = media.NaturalVideoHeight;
		}

		/// <summary>ブラウザ上の実行時、ページのプレーヤーを動画の本来のサイズにします。</summary>
		public void ChangeBrowserWindowsSize()
		{
			var media = OpenVideo();
			if (media == null) return;
			// Calls the script function resizePlayer on the hosting page with width then height,
			// so the page must define it.
			HtmlPage.Window.Invoke("resizePlayer", new object[] { media.NaturalVideoWidth, media.NaturalVideoHeight });
		}

		/// <summary>開いていて本来のサイズが分かる動画（無ければ null）</summary>
		private IMediaElementManager OpenVideo()
		{
			var media = _mainViewModel.MediaElement;
			// Returns the media element only when it is open and both natural dimensions are
			// positive; a size of zero means there is no usable size yet.
			return media == null || !media.IsOpen || media.NaturalVideoWidth <= 0 || media.NaturalVideoHeight <= 0 ? null : media;
		}
	}
}
