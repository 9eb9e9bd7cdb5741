/*
 * Toggle button that also carries a bindable volume dependency property with a default of 0.5.
 */
using System.Windows;
using System.Windows.Controls.Primitives;

namespace TORVATRA.Player.Silverlight.Control
{
	/// <summary>
	/// 音量ボタン（ミュートの切り替えと音量スライダーをまとめたコントロール）。
	/// チェックでミュート、チェック解除でミュート解除、Volume はスライダーの音量です。
	/// </summary>
	public class VolumeButton : ToggleButton
	{
		/// <summary>スライダーの音量の依存関係プロパティ</summary>
		public static readonly DependencyProperty VolumeProperty = DependencyProperty.Register("Volume", typeof(double), typeof(VolumeButton), new PropertyMetadata(0.5));

		/// <summary>スライダーの音量（0～1）</summary>
		public double Volume
		{
			// The wrapper goes straight to the dependency property without clamping, so values
			// outside 0 to 1 are kept as given.
			get { return (double)GetValue(VolumeProperty); }
			set { SetValue(VolumeProperty, value); }
		}
	}
}
