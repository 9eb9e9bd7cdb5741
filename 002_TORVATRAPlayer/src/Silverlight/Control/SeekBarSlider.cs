/*
 * Slider that forwards its thumb's drag start and completion as its own events, holds chapter info
 * for display, and maps a mouse X coordinate onto the value range.
 */
using System.Windows.Controls;
using System.Windows.Controls.Primitives;
using TORVATRA.Player.Data;

namespace TORVATRA.Player.Silverlight.Control
{
	/// <summary>
	/// チャプターを持つシークバー。つまみの幅を除いたトラックの上に 0～Maximum が並びます。
	/// </summary>
	public class SeekBarSlider : Slider
	{
		/// <summary>つまみ</summary>
		public Thumb m_horizontalThumb = new Thumb();

		/// <summary>つまみのドラッグ開始・完了をシークバーのイベントとして伝えます。</summary>
		public SeekBarSlider()
		{
			// Handlers are re-raised with the slider as sender.
			m_horizontalThumb.DragStarted += (s, e) => { if (DragStarted != null) DragStarted(this, e); };
			m_horizontalThumb.DragCompleted += (s, e) => { if (DragCompleted != null) DragCompleted(this, e); };
		}

		/// <summary>つまみのドラッグ開始</summary>
		public event DragStartedEventHandler DragStarted;

		/// <summary>つまみのドラッグ完了</summary>
		public event DragCompletedEventHandler DragCompleted;

		/// <summary>シークバーに示すチャプター</summary>
		public IChapterInfo ChapterInfo { get; set; }

		/// <summary>
		/// マウスのX座標がトラックの上なら、その位置の値を返します。
		/// </summary>
		/// <param name="x">シークバー上のX座標</param>
		/// <param name="position">その位置の値（トラック外なら 0）</param>
		/// <returns>トラックの上か</returns>
		public bool getPositionFromMouseX(double x, out double position)
		{
			position = 0;
			double thumb = m_horizontalThumb.ActualWidth;
			double track = ActualWidth - thumb;
			// A thumb as wide as the control leaves no track, so the method returns false before
			// the division below.
			if (track <= 0 || x < thumb / 2 || x > ActualWidth - thumb / 2) return false;
			// Example: width 210, thumb 10, range 0 to 100: the track is 200, and x = 105 gives
			// (105 - 5) × 100 / 200 = 50.
			position = Minimum + (x - thumb / 2) * (Maximum - Minimum) / track;
			return true;
		}
	}
}
