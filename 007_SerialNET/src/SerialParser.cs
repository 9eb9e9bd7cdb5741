using System;

namespace SerialNET
{
	/// <summary>
	/// Buffers what the reader thread receives and cuts it into packets: BufferSize bytes at a
	/// time, or from StartTrigger through EndTrigger (both kept in the packet). Bytes are held
	/// as a string with one char per byte.
	/// </summary>
	internal class SerialParser
	{
		internal int BufferSize = 0;
		internal string StartTrigger = null;
		internal string EndTrigger = null;
		private string m_data = "";

		internal void Add(byte[] Data, int Count)
		{
			m_data += ByteArrayToString(Data, Count);
		}

		internal void Reset()
		{
			m_data = "";
		}

		/// <summary>
		/// Returns the next packet and drops it from the buffer, or null while none is complete.
		/// Bytes before the start trigger are dropped. Without triggers and BufferSize, all that
		/// is buffered is one packet.
		/// </summary>
		internal string Parse()
		{
			int start = 0;
			if (!String.IsNullOrEmpty(StartTrigger))
			{
				start = m_data.IndexOf(StartTrigger, StringComparison.Ordinal);
				if (start < 0)
				{
					// keep what could be the beginning of a start trigger
					m_data = m_data.Substring(Math.Max(0, m_data.Length - StartTrigger.Length + 1));
					return null;
				}
			}

			int end;
			if (!String.IsNullOrEmpty(EndTrigger))
			{
				int from = start + (String.IsNullOrEmpty(StartTrigger) ? 0 : StartTrigger.Length);
				end = m_data.IndexOf(EndTrigger, from, StringComparison.Ordinal);
				if (end < 0)
				{
					return null;
				}
				end += EndTrigger.Length;
			}
			else if (BufferSize > 0)
			{
				end = start + BufferSize;
			}
			else
			{
				end = m_data.Length;
			}

			if (end > m_data.Length || end == start)
			{
				return null;
			}

			string packet = m_data.Substring(start, end - start);
			m_data = m_data.Substring(end);
			return packet;
		}

		internal static string ByteArrayToString(byte[] Data, int Length)
		{
			char[] chars = new char[Length];
			for (int i = 0; i < Length; i++)
			{
				chars[i] = (char)Data[i];
			}
			return new string(chars);
		}

		internal static byte[] StringToByteArray(string Data)
		{
			byte[] bytes = new byte[Data.Length];
			for (int i = 0; i < Data.Length; i++)
			{
				bytes[i] = (byte)Data[i];
			}
			return bytes;
		}
	}
}
