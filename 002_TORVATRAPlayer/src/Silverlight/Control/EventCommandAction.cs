/*
 * Trigger action that turns a triggering event into a command parameter and runs the command when
 * it accepts that parameter.
 */
using System.Windows;
using System.Windows.Input;
using System.Windows.Interactivity;

namespace TORVATRA.Player.Silverlight.Control
{
	/// <summary>
	/// イベントの内容をコマンドに渡すアクション。マウスのイベントはその位置（Point）、ドロップは
	/// ドロップされたファイル（FileInfo[]）、それ以外はイベント引数そのものを渡します。
	/// </summary>
	public class EventCommandAction : TriggerAction<FrameworkElement>
	{
		/// <summary>実行するコマンド</summary>
		public ICommand Command { get; set; }

		protected override void Invoke(object parameter)
		{
			MouseEventArgs mouse = parameter as MouseEventArgs;
			DragEventArgs drop = parameter as DragEventArgs;
			// Mouse positions are relative to the element the action is attached to.
			object value = mouse != null ? mouse.GetPosition(AssociatedObject)
				: drop != null ? drop.Data.GetData(DataFormats.FileDrop)
				: parameter;
			// CanExecute sees the same converted value that Execute receives; with no command,
			// nothing happens.
			if (Command != null && Command.CanExecute(value)) Command.Execute(value);
		}
	}
}
