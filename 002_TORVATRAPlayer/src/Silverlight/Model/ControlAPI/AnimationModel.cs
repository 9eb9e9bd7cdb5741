/*
 * Chooses one of the view's loading storyboards by state and runs it, stopping the previous one
 * first so only the latest runs. Each call to Start looks the storyboard up again by resource name
 * on the main view model's control.
 */
using System.Windows.Media.Animation;
using TORVATRA.Common;
using TORVATRA.Error;
using TORVATRA.Log;
using TORVATRA.Player.Silverlight.ViewModel;
using Microsoft.Web.Media.SmoothStreaming;

namespace TORVATRA.Player.Silverlight.Model.ControlAPI
{
	/// <summary>
	/// 読み込み中アニメーションを止める操作
	/// </summary>
	public interface IMediaAnimation
	{
		void Stop();
	}

	/// <summary>
	/// 読み込み中アニメーション（通信中、メディアを開いている、バッファ中、ライセンス取得中）の表示を担当
	/// </summary>
	public class AnimationModel : IMediaAnimation
	{
		private static Logger log = new Logger(typeof(AnimationModel));
		private static ErrorCodesAndType _errorType = new ErrorCodesAndType(MajorCode.CONTROL, MinorCode.ZZZEMPTY, ProcessType.AnimationModel);

		/// <summary>通信中を示す状態（メディアの状態ではない）</summary>
		public const int Communicating = -1;

		private MainViewModel _mainViewModel;

		public AnimationModel(MainViewModel mainViewModel)
		{
			if (mainViewModel == null) { throw new ArgumentNullAssert("mainViewModel", 0, _errorType); }
			_mainViewModel = mainViewModel;
		}

		/// <summary>最後に始めたアニメーション（無ければ null）</summary>
		private Storyboard _storyboard;

		/// <summary>
		/// 状態に合ったアニメーションを始めます。
		/// </summary>
		/// <param name="state">-1（通信中）またはメディアの状態</param>
		public void Start(int state)
		{
			log.Debug("アニメーション開始 state=" + state);
			Stop();
			_storyboard = StoryboardOf(state);
			_storyboard.Begin();
		}

		/// <summary>アニメーションを止めます。</summary>
		public void Stop()
		{
			// Before any Start there is nothing to stop; the field is not cleared, so repeated
			// calls just stop the same storyboard again.
			if (_storyboard != null) _storyboard.Stop();
		}

		/// <summary>状態に応じたビューのストーリーボード（通信中、オープン中、バッファ中、ライセンス取得中）</summary>
		private Storyboard StoryboardOf(int state)
		{
			// Any state other than -1, Opening or Buffering falls to the licensing animation.
			string name = state == Communicating ? "communicating_animation"
				: state == SmoothStreamingMediaElementState.Opening ? "mediaopen_animation"
				: state == SmoothStreamingMediaElementState.Buffering ? "buffering_animation"
				: "licensing_animation";
			object storyboard;
			_mainViewModel._control.Resources.TryGetValue(name, out storyboard);
			// A missing or non-Storyboard resource yields an empty Storyboard, so Begin in Start
			// always has an object to run.
			return storyboard as Storyboard ?? new Storyboard();
		}
	}
}
