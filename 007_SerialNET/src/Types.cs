/*
 * Public port settings and event callback delegates. Handshake values combine as flags (RTS | DTR
 * = 3), and Parity.No is another name for None.
 */
using System;

namespace SerialNET
{
	public enum Parity
	{
		None = 0,
		No = None
	}

	public enum StopBits
	{
		One = 0
	}

	[Flags]
	public enum Handshake
	{
		None = 0,
		RTS = 1,
		DTR = 2
	}

	internal enum Platform
	{
		WinXP,
		WinCE
	}

	public delegate void OnRead(string Data);
	public delegate void OnWritten(int Count);
	public delegate void OnDSR(bool State);
	public delegate void OnCTS(bool State);
	public delegate void OnRI(bool State);
	public delegate void OnDCD(bool State);
	public delegate void OnForceClose(int Error);
}
