/*
 * Writes the port's line settings and timeouts to the open handle and runs the two worker threads.
 * The reader thread starts the writer, serves purge requests, feeds incoming bytes to m_parser,
 * raises events through m_marshal_event, and closes the port when it stops. The writer drains
 * m_write_list whenever m_write_ev is signalled, and m_lock guards the parser and the list.
 */
using System;
using System.Threading;

namespace SerialNET
{
	/// <summary>
	/// The port's settings as written to the device, and its reader and writer threads.
	/// </summary>
	public partial class Port
	{
		private void m_write_dcb()
		{
			Win32.DCB dcb = new Win32.DCB();
			dcb.BaudRate = m_baud_rate;
			dcb.ByteSize = (byte)m_byte_size;
			dcb.Parity = (byte)m_parity;
			dcb.StopBits = (byte)m_stop_bits;
			// Handshake.RTS turns on CTS output flow and hands the RTS line to the driver; without
			// it, RTS follows m_rts. DTR and DSR pair the same way, so Handshake.RTS alone with
			// m_dtr true gives RTS handshaking and DTR held on.
			dcb.OutxCtsFlow = (m_handshake & Handshake.RTS) == Handshake.RTS;
			dcb.OutxDsrFlow = (m_handshake & Handshake.DTR) == Handshake.DTR;
			dcb.RtsControl = dcb.OutxCtsFlow ? Win32.RTS_CONTROL_HANDSHAKE :
				(m_rts ? Win32.RTS_CONTROL_ENABLE : Win32.RTS_CONTROL_DISABLE);
			dcb.DtrControl = dcb.OutxDsrFlow ? Win32.DTR_CONTROL_HANDSHAKE :
				(m_dtr ? Win32.DTR_CONTROL_ENABLE : Win32.DTR_CONTROL_DISABLE);

			if (!Win32.SetCommState(m_handle, ref dcb))
			{
				m_throw(Win32.GetLastError() + ": Error setting port settings");
			}
		}

		private void m_write_commtimeouts()
		{
			// A read returns what has arrived, or nothing after SERIAL_TIMEOUT ms.
			Win32.COMMTIMEOUTS timeouts = new Win32.COMMTIMEOUTS();
			timeouts.ReadTotalTimeoutConstant = SERIAL_TIMEOUT;

			if (!Win32.SetCommTimeouts(m_handle, ref timeouts))
			{
				m_throw(Win32.GetLastError() + ": Error setting timeouts");
			}
		}

		private void m_read_func()
		{
			byte[] buf = new byte[1024];
			int read = 0;
			string packet;
			CallbackWrapper wrapper;

			// the writer lives as long as the reader: m_close_port ends it
			m_stop_write = false;
			m_write_thread = new Thread(new ThreadStart(m_write_func));
			m_write_thread.Start();

			m_read_started_ev.Set();

			while (!m_stop_read)
			{
				// Purge requests are carried out here on the reader thread, between reads.
				// Clearing the receive buffer also resets the parser so no partial packet
				// survives, and m_purged_ev then releases the requester.
				if (m_purge_action != 0)
				{
					Win32.PurgeComm(m_handle, m_purge_action);
					if ((m_purge_action & Win32.PURGE_RXCLEAR) != 0)
					{
						Monitor.Enter(m_lock);
						m_parser.Reset();
						Monitor.Exit(m_lock);
					}
					m_purge_action = 0;
					m_purged_ev.Set();
				}

				// A failed read reports the Win32 error to OnForceClose, ends the loop and falls
				// through to m_close_port.
				if (!Win32.ReadFile(m_handle, buf, buf.Length, ref read, IntPtr.Zero))
				{
					if (OnForceClose != null)
					{
						wrapper = new CallbackWrapper(this);
						wrapper.DoOnForceClose = true;
						wrapper.IntData = Win32.GetLastError();
						m_marshal_event(wrapper);
					}
					break;
				}

				if (read > 0)
				{
					Monitor.Enter(m_lock);
					m_parser.Add(buf, read);
					// Every chunk of data reloads the countdown from m_timeout, while an empty
					// read goes to m_check_timeout instead.
					m_countdown = m_timeout;
					Monitor.Exit(m_lock);

					if (OnRead == null)
					{
						m_noevents_read_ev.Set(); // wake m_read
					}
					else
					{
						// Each complete packet becomes its own OnRead event, and m_lock is held
						// only around Parse, not while an event is marshalled.
						do
						{
							Monitor.Enter(m_lock);
							packet = m_parser.Parse();
							Monitor.Exit(m_lock);

							if (packet != null)
							{
								wrapper = new CallbackWrapper(this);
								wrapper.DoOnRead = true;
								wrapper.StringData = packet;
								m_marshal_event(wrapper);
							}
						}
						while (packet != null);
					}
				}
				else
				{
					m_check_timeout();
				}

				int modemstat = 0;
				if (Win32.GetCommModemStatus(m_handle, ref modemstat))
				{
					// Each status bit is compared with that line's last state, so an event fires
					// only on a change and only when that line has a handler.
					if ((wrapper = m_line_change(modemstat & 0x10, ref m_old_cts, OnCTS)) != null)
					{
						wrapper.DoOnCTS = true;
						m_marshal_event(wrapper);
					}
					if ((wrapper = m_line_change(modemstat & 0x20, ref m_old_dsr, OnDSR)) != null)
					{
						wrapper.DoOnDSR = true;
						m_marshal_event(wrapper);
					}
					if ((wrapper = m_line_change(modemstat & 0x40, ref m_old_ri, OnRI)) != null)
					{
						wrapper.DoOnRI = true;
						m_marshal_event(wrapper);
					}
					if ((wrapper = m_line_change(modemstat & 0x80, ref m_old_dcd, OnDCD)) != null)
					{
						wrapper.DoOnDCD = true;
						m_marshal_event(wrapper);
					}
				}
			}

			m_close_port();
		}

		/// <summary>
		/// Records a modem line's new state; returns an event for it when it changed and somebody
		/// listens.
		/// </summary>
		private CallbackWrapper m_line_change(int bit, ref bool old, Delegate handler)
		{
			bool state = bit != 0;
			if (state == old)
			{
				return null;
			}
			// The state is recorded even when there is no handler, so a later subscriber is not
			// told of an old change.
			old = state;
			if (handler == null)
			{
				return null;
			}
			CallbackWrapper wrapper = new CallbackWrapper(this);
			wrapper.BoolData = state;
			return wrapper;
		}

		private void m_write_func()
		{
			bool running = true;
			string data;
			byte[] bytes;
			int written;

			while (running)
			{
				m_write_ev.WaitOne();
				// The stop flag is read after the wake, and the queue is still drained once more
				// before the loop ends.
				running = !m_stop_write;

				Monitor.Enter(m_lock);
				while (m_write_list.Count > 0)
				{
					data = (string)m_write_list[0];
					m_write_list.RemoveAt(0);
					// The lock is released during WriteFile so callers can keep queueing.
					Monitor.Exit(m_lock);

					bytes = StringToByteArray(data);
					written = 0;
					if (!Win32.WriteFile(m_handle, bytes, bytes.Length, ref written, IntPtr.Zero))
					{
						written = 0;
					}
					m_bytes_written = written;

					if (OnWritten != null)
					{
						CallbackWrapper wrapper = new CallbackWrapper(this);
						wrapper.DoOnWritten = true;
						wrapper.IntData = written;
						m_marshal_event(wrapper);
					}
					else
					{
						m_written_ev.Set();
					}

					Monitor.Enter(m_lock);
				}
				Monitor.Exit(m_lock);
			}
		}
	}
}
