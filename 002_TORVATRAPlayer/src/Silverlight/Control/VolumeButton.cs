namespace TORVATRA.Player.Silverlight.Control
{
	/// <summary>
	/// 音量ボタン（ミュートの切り替えと音量スライダーをまとめたコントロール）
	/// </summary>
	public class VolumeButton : System.Windows.Controls.Control
	{
	}
}
