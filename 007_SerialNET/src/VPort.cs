namespace SerialNET
{
	/// <summary>
	/// A virtual port. VCallbackWrapper hands its events back here, on the parent's thread; nothing in
	/// SerialNET opens a virtual port or listens to one, so there is no one to tell.
	/// </summary>
	internal class VPort
	{
		internal void DoEvent(VCallbackWrapper callback)
		{
		}
	}
}
