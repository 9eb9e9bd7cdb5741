// Stand-in for the Windows serial API (kernel32) that SerialNET's Port calls through Win32;
// this machine has neither that API nor a serial port. It is compiled into SerialNET.
//
// The environment variable SERIALNET_PORTS names a folder, and port COMn is the file COMn in
// it. Whoever plays the device appends what the device sends to that file; ReadFile returns
// what lies past the port's read position, which starts at the end of the file when the port
// opens. What the port writes is appended to COMn.out, for the device side to read. The modem
// lines are wired as on a loopback plug: CTS follows RTS, DSR and DCD follow DTR, RI stays off.
using System;
using System.Collections;
using System.IO;
using System.Threading;

namespace SerialNET
{
	internal class Win32
	{
		internal const int FILE_FLAG_OVERLAPPED = 0x40000000;
		internal static readonly IntPtr INVALID_HANDLE_VALUE = new IntPtr(-1);

		// errors
		internal const int FILE_NOT_FOUND = 2;
		internal const int ERROR_ACCESS_DENIED = 5;
		internal const int ERROR_INVALID_HANDLE = 6;
		internal const int ERROR_READ_FAULT = 30;
		internal const int ERROR_INVALID_PARAMETER = 87;

		// EscapeCommFunction
		internal const int SETRTS = 3;
		internal const int CLRRTS = 4;
		internal const int SETDTR = 5;
		internal const int CLRDTR = 6;
		internal const int SETBREAK = 8;
		internal const int CLRBREAK = 9;
		internal const int SETIR = 10;
		internal const int CLRIR = 11;

		// PurgeComm
		internal const int PURGE_TXCLEAR = 0x04;
		internal const int PURGE_RXCLEAR = 0x08;

		// DCB
		internal const int DTR_CONTROL_DISABLE = 0;
		internal const int DTR_CONTROL_ENABLE = 1;
		internal const int DTR_CONTROL_HANDSHAKE = 2;
		internal const int RTS_CONTROL_DISABLE = 0;
		internal const int RTS_CONTROL_ENABLE = 1;
		internal const int RTS_CONTROL_HANDSHAKE = 2;

		// GetCommModemStatus
		private const int MS_CTS_ON = 0x10;
		private const int MS_DSR_ON = 0x20;
		private const int MS_RLSD_ON = 0x80;

		internal struct DCB
		{
			internal int BaudRate;
			internal byte ByteSize;
			internal byte Parity;
			internal byte StopBits;
			internal bool OutxCtsFlow;
			internal bool OutxDsrFlow;
			internal int DtrControl;
			internal int RtsControl;
		}

		internal struct COMMTIMEOUTS
		{
			internal int ReadTotalTimeoutConstant;
		}

		private class Line
		{
			internal string Name;
			internal FileStream In;
			internal long Position;
			internal bool DTR, RTS, Break, IR;
			internal int ReadTimeout;
		}

		private static Hashtable m_lines = new Hashtable(); // handle -> Line
		private static int m_next_handle = 1;

		[ThreadStatic]
		private static int m_last_error;

		internal static Platform Platform
		{
			get
			{
				return Environment.OSVersion.Platform == PlatformID.WinCE ? Platform.WinCE : Platform.WinXP;
			}
		}

		internal static int GetLastError()
		{
			return m_last_error;
		}

		private static bool m_fail(int error)
		{
			m_last_error = error;
			return false;
		}

		private static Line m_line(IntPtr handle)
		{
			lock (m_lines)
			{
				return (Line)m_lines[handle.ToInt32()];
			}
		}

		internal static IntPtr CreateFile(string name, int access, int share, IntPtr security,
			int creation, int flags, IntPtr template)
		{
			// "\\.\COM1" or "COM1:"
			name = name.Substring(name.LastIndexOf('\\') + 1).TrimEnd(':');
			string path = Path.Combine(Environment.GetEnvironmentVariable("SERIALNET_PORTS") ?? ".", name);

			lock (m_lines)
			{
				foreach (Line open in m_lines.Values)
				{
					if (open.Name == path)
					{
						m_fail(ERROR_ACCESS_DENIED);
						return INVALID_HANDLE_VALUE;
					}
				}
				if (!File.Exists(path))
				{
					m_fail(FILE_NOT_FOUND);
					return INVALID_HANDLE_VALUE;
				}

				Line line = new Line();
				line.Name = path;
				line.In = new FileStream(path, FileMode.Open, FileAccess.Read, FileShare.ReadWrite | FileShare.Delete, 1);
				line.Position = line.In.Length;
				int handle = m_next_handle++;
				m_lines[handle] = line;
				return new IntPtr(handle);
			}
		}

		internal static bool CloseHandle(IntPtr handle)
		{
			Line line = m_line(handle);
			if (line == null)
			{
				return m_fail(ERROR_INVALID_HANDLE);
			}
			lock (m_lines)
			{
				m_lines.Remove(handle.ToInt32());
			}
			line.In.Close();
			return true;
		}

		internal static bool SetCommState(IntPtr handle, ref DCB dcb)
		{
			Line line = m_line(handle);
			if (line == null)
			{
				return m_fail(ERROR_INVALID_HANDLE);
			}
			line.DTR = dcb.DtrControl != DTR_CONTROL_DISABLE;
			line.RTS = dcb.RtsControl != RTS_CONTROL_DISABLE;
			return true;
		}

		internal static bool SetCommTimeouts(IntPtr handle, ref COMMTIMEOUTS timeouts)
		{
			Line line = m_line(handle);
			if (line == null)
			{
				return m_fail(ERROR_INVALID_HANDLE);
			}
			line.ReadTimeout = timeouts.ReadTotalTimeoutConstant;
			return true;
		}

		internal static bool EscapeCommFunction(IntPtr handle, int func)
		{
			Line line = m_line(handle);
			if (line == null)
			{
				return m_fail(ERROR_INVALID_HANDLE);
			}
			switch (func)
			{
				case SETRTS: line.RTS = true; break;
				case CLRRTS: line.RTS = false; break;
				case SETDTR: line.DTR = true; break;
				case CLRDTR: line.DTR = false; break;
				case SETBREAK: line.Break = true; break;
				case CLRBREAK: line.Break = false; break;
				case SETIR: line.IR = true; break;
				case CLRIR: line.IR = false; break;
				default: return m_fail(ERROR_INVALID_PARAMETER);
			}
			return true;
		}

		internal static bool GetCommModemStatus(IntPtr handle, ref int status)
		{
			Line line = m_line(handle);
			if (line == null)
			{
				return m_fail(ERROR_INVALID_HANDLE);
			}
			status = (line.RTS ? MS_CTS_ON : 0) | (line.DTR ? MS_DSR_ON | MS_RLSD_ON : 0);
			return true;
		}

		internal static bool PurgeComm(IntPtr handle, int flags)
		{
			Line line = m_line(handle);
			if (line == null)
			{
				return m_fail(ERROR_INVALID_HANDLE);
			}
			if ((flags & PURGE_RXCLEAR) != 0)
			{
				line.Position = line.In.Length;
			}
			return true; // writes are never pending
		}

		/// <summary>
		/// Returns what has arrived past the read position, waiting up to the read timeout for
		/// the first byte.
		/// </summary>
		internal static bool ReadFile(IntPtr handle, byte[] buffer, int count, ref int read, IntPtr overlapped)
		{
			Line line = m_line(handle);
			if (line == null)
			{
				return m_fail(ERROR_INVALID_HANDLE);
			}
			read = 0;
			DateTime deadline = DateTime.Now.AddMilliseconds(line.ReadTimeout);
			try
			{
				while (line.In.Length <= line.Position && DateTime.Now < deadline)
				{
					Thread.Sleep(10);
				}
				if (line.In.Length > line.Position)
				{
					line.In.Position = line.Position;
					read = line.In.Read(buffer, 0, (int)Math.Min(count, line.In.Length - line.Position));
					line.Position += read;
				}
			}
			catch (IOException)
			{
				return m_fail(ERROR_READ_FAULT);
			}
			return true;
		}

		internal static bool WriteFile(IntPtr handle, byte[] buffer, int count, ref int written, IntPtr overlapped)
		{
			Line line = m_line(handle);
			if (line == null)
			{
				return m_fail(ERROR_INVALID_HANDLE);
			}
			using (FileStream output = new FileStream(line.Name + ".out", FileMode.Append, FileAccess.Write, FileShare.ReadWrite | FileShare.Delete))
			{
				output.Write(buffer, 0, count);
			}
			written = count;
			return true;
		}
	}
}
