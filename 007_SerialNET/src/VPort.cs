using System;

namespace SerialNET
{
	/// <summary>
	/// A virtual port. VCallbackWrapper hands its events back here, on the parent's thread.
	/// </summary>
	internal class VPort
	{
		internal event EventHandler OnOpened;
		internal event EventHandler OnClosed;
		internal event SerialNET.OnRead OnDataFromPort;

		internal void DoEvent(VCallbackWrapper callback)
		{
			if (callback.DoOnOpened && OnOpened != null)
			{
				OnOpened(this, EventArgs.Empty);
			}
			else if (callback.DoOnClosed && OnClosed != null)
			{
				OnClosed(this, EventArgs.Empty);
			}
			else if (callback.DoOnDataFromPort && OnDataFromPort != null)
			{
				OnDataFromPort(callback.StringData);
			}
		}
	}
}
