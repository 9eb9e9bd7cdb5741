/*
 * Opens and configures a Windows or Windows CE serial port through Win32 calls, and delivers its
 * data and line-state changes either as events or through blocking Read calls. Port keeps every
 * setting in fields and pushes it to the device through m_write_dcb whenever the port is open.
 * Enabled opens the handle, applies the settings, and starts a reader thread, waiting until that
 * thread signals it has started. Events are queued as CallbackWrapper objects in m_dispatch_list,
 * and a dispatch thread started by the constructor delivers them, through Parent.Invoke when a
 * Parent control is set. License keeps process-wide flags that Enabled checks first, so a key must
 * be accepted before any port opens, and Error turns a native error handle into exceptions.
 */
using System;
using System.Runtime.InteropServices;
using System.Threading;
using System.Collections;
using System.Windows.Forms;

namespace SerialNET
{
	/// <summary>
	/// Carries one queued Port event across threads; DoEvent tests the flags in a fixed order, so
	/// only the first set flag counts, and the payload field used depends on the event.
	/// </summary>
	internal class CallbackWrapper
	{
		internal bool DoOnRead = false;
		internal bool DoOnCTS = false;
		internal bool DoOnDSR = false;
		internal bool DoOnRI = false;
		internal bool DoOnDCD = false;
		internal bool DoOnForceClose = false;
		internal bool DoOnWritten = false;
		/// <summary>
		/// StringData carries read packets, BoolData carries new line states, and IntData carries
		/// byte counts or force-close codes.
		/// </summary>
		internal string StringData = null;
		internal bool BoolData = false;
		internal int IntData = 0;

		private Port m_parent = null;

		internal CallbackWrapper(Port parent)
		{
			m_parent = parent;
		}

		/// <summary>
		/// Has the EventHandler signature so the dispatch thread can pass it to Control.Invoke; it
		/// then runs on the control's thread and hands itself back to the owning Port.
		/// </summary>
		internal void ChangeToMainThread(Object o, EventArgs ea)
		{
			m_parent.DoEvent(this);
		}
	}

	/// <summary>
	/// Same cross-thread carrier as CallbackWrapper, but for VPort and its opened, closed and data
	/// events.
	/// </summary>
	internal class VCallbackWrapper
	{
		internal bool DoOnOpened = false;
		internal bool DoOnClosed = false;
		internal bool DoOnDataFromPort = false;
		internal string StringData = null;

		private VPort m_parent = null;

		internal VCallbackWrapper(VPort parent)
		{
			m_parent = parent;
		}

		internal void ChangeToMainThread(Object o, EventArgs ea)
		{
			m_parent.DoEvent(this);
		}
	}


	/// <summary>
	/// Reads the error state behind a native handle; each static helper picks the CE or XP library
	/// entry point from Win32.Platform at call time.
	/// </summary>
	internal class Error
	{
		[DllImport("SerialXP.dll", EntryPoint = "Error_ErrNum")]
		private static extern Int16 Error_ErrNum_XP(Int32 handle);
		[DllImport("SerialCE.dll", EntryPoint = "Error_ErrNum")]
		private static extern Int16 Error_ErrNum_CE(Int32 handle);
		[DllImport("SerialXP.dll", EntryPoint = "Error_ErrDesc")]
		private static extern void Error_ErrDesc_XP(Int32 handle, ref IntPtr msg);
		[DllImport("SerialCE.dll", EntryPoint = "Error_ErrDesc")]
		private static extern void Error_ErrDesc_CE(Int32 handle, ref IntPtr msg);

		private int m_error_handle;

		internal Error(int handle)
		{
			m_error_handle = handle;
		}

		/// <summary>
		/// Error number zero means success; any other number fetches a Unicode description and
		/// throws, so code 5 with text "x" gives the message "[5] x".
		/// </summary>
		internal void m_check_err()
		{
			Int16 err_num = Error_ErrNum(m_error_handle);
			if (err_num != 0)
			{
				IntPtr ptr = new System.IntPtr(0);
				Error_ErrDesc(m_error_handle, ref ptr);
				string str = Marshal.PtrToStringUni(ptr);
				throw new Exception("[" + err_num.ToString() + "] " + str);
			}
		}

		private static Int16 Error_ErrNum(int handle)
		{
			if (Win32.Platform == Platform.WinCE)
			{
				return Error_ErrNum_CE(handle);
			}
			else
			{
				return Error_ErrNum_XP(handle);
			}
		}

		private static void Error_ErrDesc(int handle, ref IntPtr msg)
		{
			if (Win32.Platform == Platform.WinCE)
			{
				Error_ErrDesc_CE(handle, ref msg);
			}
			else
			{
				Error_ErrDesc_XP(handle, ref msg);
			}
		}
	}

	/// <summary>
	/// Holds licence state in static fields, so a key set through any instance applies to the whole
	/// process; Port.Enabled calls IsStandard before doing anything else.
	/// </summary>
	public class License
	{	
		private const int TRIAL_KEY = 0;
		private const int STANDARD_KEY = 1;
		private const int PRO_KEY = 2;
		private static bool m_pro;
		private static bool m_standard;
		private static bool m_license_key_valid;
		/// <summary>
		/// Static reference to the instance whose key passed, which keeps that instance reachable
		/// for as long as the process runs.
		/// </summary>
		private static License m_unload_stopper; 

		public License()
		{
		}

		public string LicenseKey
		{
			// Tries the pro, standard and trial levels in that order, and the first level that
			// passes sets the flags; a trial pass sets the pro flags. When all three fail, the
			// exception from the trial attempt is rethrown. Once any key has been accepted,
			// m_test_key returns at once, so any later assignment passes the first attempt and
			// calls SetPro.
			set
			{
				bool bError = true;
				Exception ex = null;

				if (bError) try { m_test_key(value, PRO_KEY); SetPro(); bError = false; }
					catch (Exception e) { ex = e; }

				if (bError) try { m_test_key(value, STANDARD_KEY); SetStandard(); bError = false; }
					catch (Exception e) { ex = e; }

				// trial
				if (bError) try { m_test_key(value, TRIAL_KEY); SetPro(); bError = false; }
					catch (Exception e) { ex = e; }

				if (bError)
				{
					throw ex;
				}
			}
		}

		internal static void IsPro()
		{
			if (!m_pro)
			{
				throw new Exception("Not a SerialTools Pro license");
			}
	        }

			/// <summary>
			/// Pro implies standard, so code guarded by IsStandard also accepts a pro licence.
			/// </summary>
			internal static void SetPro()
			{
				m_pro = true;
				m_standard = true;
			}

		internal static void IsStandard()
		{
			if (!m_standard)
			{
				throw new Exception("You need at least a SerialTools Standard License");
			}
		}

		/// <summary>
		/// Clears the pro flag, so a standard key set after a pro key downgrades the process.
		/// </summary>
		private void SetStandard()
		{
			m_standard = true;
			m_pro = false;
		}

		/// <summary>
		/// Throws unless the key decodes correctly for the given level, and on success caches the
		/// result for all later calls.
		/// </summary>
		private void m_test_key(string key, int level)
		{
			if (m_license_key_valid)
			{
				return;
			}
			
			bool bError = false;
			byte[] okey;
			byte[] key_deskpro = new byte[32];
			byte[] key_deskstd = new byte[32];
			byte[] key_ceprotrial = new byte[32];
			byte[] key_cestd = new byte[32];

			// The decoding table depends on the platform and on whether the level is PRO_KEY; the
			// standard and trial levels share one table on each platform.
			if (Win32.Platform == Platform.WinCE)
			{
				if (level==PRO_KEY)
				{
					okey = key_ceprotrial;
				}
				else
				{
					okey = key_deskpro;
				}
			}
			else
			{	
				if (level==PRO_KEY)
				{
					okey = key_cestd;
				}
				else
				{
					okey = key_deskstd;
				}
			}

			DateTime date = DateTime.Now;
			// Uses the same rough day count as the key's expiry date, so only their ordering
			// matters: day 31 of month m and day 1 of month m+1 both give 30m+31.
			int cur_days = date.Year * 365 + date.Month * 30 + date.Day;

			// A key must be exactly 36 characters; any other length fails without decoding.
			if (key.Length != 36)
			{
				bError = true; 
			}
			else
			{
				byte[] dec_key = new byte[36];
				short i;
				byte dec;
				int sum = 0;
				char[] key_arr = key.ToCharArray();

				// Characters 32 to 35 reuse table bytes 0 to 3 through i%32, and only the first 32
				// decoded characters feed the checksum.
				for (i=0; i<36; i++)
				{
					dec = m_de_byte((byte)key_arr[i], okey[i%32]);
					dec_key[i]=dec;

					if (i<32)
					{
						sum += dec - '!'; // 33 == '!'
					}
				}

				// The last four decoded characters hold the checksum as a four-digit decimal,
				// compared against the sum just built.
				if (sum == m_array_to_short(dec_key, 32, 4))
				{
					// A leading '1' passes for the pro or standard level; any other case passes
					// only with a leading '0' tested at the trial level and an expiry date that is
					// still valid.
					if (dec_key[0]!=STANDARD_KEY+'0' || (level!=PRO_KEY && level!=STANDARD_KEY))
					{
						if (dec_key[0] == TRIAL_KEY+'0' && level==TRIAL_KEY)
						{
							// Decoded characters 1 to 8 hold the expiry as four year digits, two
							// month digits and two day digits; a key whose expiry day count equals
							// today's still passes.
							short year = m_array_to_short(dec_key, 1, 4);
							short month = m_array_to_short(dec_key, 5, 2);
							short day = m_array_to_short(dec_key, 7, 2);
							int days = year * 365 + month * 30 + day;

							if (days < cur_days)
							{
								bError = true;
							}
						}
						else
						{
							bError = true;
						}
					}
				}
				else
				{
					bError = true;
				}
			}

			if (bError)
			{
				throw new Exception("License key is invalid. " +
					"Please visit http://vendor.example/serialtools");
			}

			// Later calls return early because of this flag, so a key is never decoded twice.
			m_license_key_valid = true;
			m_unload_stopper = this;
		}

		/// <summary>
		/// Maps the character to a base-62 index (digits 0-9, uppercase 10-35, lowercase 36-61,
		/// anything else 0), adds the table byte modulo 62 and maps the result back. For example,
		/// 'A' (10) with table byte 3 gives 13, which is 'D'. The result is always in 0..61, so a
		/// character is always produced.
		/// </summary>
		private byte m_de_byte(byte encrypted, byte key)
		{
			int decrypted = 0;
			int e = encrypted;

			// get char value
			if (e >= '0' && e <= '9')
			{
				e = e - '0';
			}
			else if (e >= 'A' && e <= 'Z')
			{
				e = e - 'A' + 10;
			}
			else if (e >= 'a' && e <= 'z')
			{
				e = e - 'a' + 10 + ('Z' - 'A' + 1);
			}
			else
			{
				e = 0;
			}

			e = (e + key) % 62;

			if (e >= 0 && e <= 9)
			{
				decrypted = e + '0';
			}
			else if (e >= 10 && e <= 35)
			{
				decrypted = e + 'A' - 10;
			}
			else if (e >= 36 && e <= 61)
			{
				decrypted = e + 'a' - 36;
			}

			return (byte)(decrypted);
		}

		/// <summary>
		/// Reads len ASCII digits as a decimal number, so "0137" gives 137. Only lengths 4 and 2
		/// are handled and any other length gives 0; non-digit bytes are not rejected.
		/// </summary>
		private short m_array_to_short(byte[] arr, short start, short len)
		{
			int val=0;

			if (len==4)
			{
				val += (arr[start + 0] - '0') * 1000;
				val += (arr[start + 1] - '0') * 100;
				val += (arr[start + 2] - '0') * 10;
				val += (arr[start + 3] - '0');
			}

			if (len==2)
			{
				val += (arr[start + 0] - '0') * 10;
				val += (arr[start + 1] - '0');
			}

			return (short)(val);
		}
	}


	public partial class Port : IDisposable
	{
		/// <summary>
		/// Each m_check_timeout call subtracts this many milliseconds from m_countdown.
		/// </summary>
		private const int SERIAL_TIMEOUT = 200;

		// to detect redundant calls
		private bool m_disposed = false;

		// event handling
		public event SerialNET.OnRead OnRead;
		public event SerialNET.OnWritten OnWritten;
		public event SerialNET.OnDSR OnDSR;
		public event SerialNET.OnCTS OnCTS;
		public event SerialNET.OnRI OnRI;
		public event SerialNET.OnDCD OnDCD;
		public event SerialNET.OnForceClose OnForceClose;

		// purge stuff
		private object m_write_lock = new object();
		/// <summary>
		/// Purge stores PURGE_RXCLEAR and PURGE_TXCLEAR bits here, then blocks on m_purged_ev until
		/// that event is set.
		/// </summary>
		private int m_purge_action = 0;
		private AutoResetEvent m_purged_ev = new AutoResetEvent(false);

		// read stuff
		private object m_read_lock = new object();
		/// <summary>
		/// Wakes a blocking Read either when new data may be parseable or when m_read_timeout
		/// fires; m_noevents_read_timeout tells the two cases apart.
		/// </summary>
		private AutoResetEvent m_noevents_read_ev = new AutoResetEvent(false);
		private System.Threading.Timer m_noevents_read_timer = null;
		private bool m_noevents_read_timeout = false;

		// ports
		// param variables
		private int m_baud_rate = 9600;
		private int m_com_port = 1;
		private Parity m_parity = Parity.No;
		private StopBits m_stop_bits = StopBits.One;
		private int m_byte_size = 8;
		private int m_timeout = 0;
		private Handshake m_handshake = Handshake.None;
		// current settings
		private IntPtr m_handle = IntPtr.Zero;
		private Control m_parent = null;
		private bool m_dtr = true;
		private bool m_rts = false;
		private bool m_old_cts = false;
		private bool m_old_dsr = false;
		private bool m_old_ri = false;
		private bool m_old_dcd = false;
		private bool m_infra_red = false;
		/// <summary>
		/// Milliseconds left before a timeout OnRead(null) fires; it is reloaded from m_timeout
		/// when the port is enabled and whenever Timeout is set.
		/// </summary>
		private int m_countdown;
		private int m_last_timeout = 0;
		private SerialParser m_parser = new SerialParser();

		// reader thread stuff
		Thread m_read_thread = null;
		/// <summary>
		/// Starts true, so m_marshal_event and DoEvent drop events until Enabled opens the port.
		/// </summary>
		private bool m_stop_read = true;
		private AutoResetEvent m_read_started_ev = new AutoResetEvent(false);
		private AutoResetEvent m_read_ended_ev = new AutoResetEvent(false);
		/// <summary>
		/// Guards the parser, the dispatch and write queues, and m_countdown, which the reader,
		/// writer, dispatch and caller threads share.
		/// </summary>
		private object m_lock = new object();

		// writer thread stuff
		Thread m_write_thread = null;
		private AutoResetEvent m_write_ev = new AutoResetEvent(false);
		private ArrayList m_write_list = new ArrayList();
		private bool m_stop_write = false;
		private AutoResetEvent m_written_ev = new AutoResetEvent(false);
		private int m_bytes_written = 0;

		// dispatch thread stuff
		Thread m_dispatch_thread = null;
		private AutoResetEvent m_dispatch_ev = new AutoResetEvent(false);
		private ArrayList m_dispatch_list = new ArrayList();
		private bool m_stop_dispatch = false;

		/// <summary>
		/// The dispatch thread runs from construction until Dispose; it is a background thread, so
		/// it does not keep the process alive. The read timer is created stopped, with due time and
		/// period both -1.
		/// </summary>
		public Port()
		{
			m_dispatch_thread = new Thread(new ThreadStart(m_dispatch_func));
			m_dispatch_thread.IsBackground = true;
			m_dispatch_thread.Start();
			m_noevents_read_timer = new System.Threading.Timer(new TimerCallback(m_read_timeout), null, -1, -1);
		}

		public void Dispose() 
		{
			Dispose(true);
			GC.SuppressFinalize(this);
		}

		/// <summary>
		/// Disables the port first so the reader ends and the handle closes, then sets the stop
		/// flag before waking the dispatch thread so that the thread exits instead of draining.
		/// Repeated calls skip all of this.
		/// </summary>
		protected virtual void Dispose(bool disposing)
		{
			if (!m_disposed)
			{ 
				// Stop com port if it is enabled
				if (Enabled)
				{
					Enabled = false;
				}

				// clean up thread
				m_stop_dispatch = true;
				m_dispatch_ev.Set();
			}

			m_disposed = true;
		}

		private void m_check_disposed()
		{
			if (m_disposed)
			{
				throw new ObjectDisposedException("Port");
			}
		}

		/// <summary>
		/// Returns port numbers found in the registry, sorted ascending, or an empty array when the
		/// registry key is missing.
		/// </summary>
		static public byte[] List
		{
			get
			{
				if (Win32.Platform == Platform.WinCE)
				{
					return m_port_list_ce();
				}
				else
				{
					return m_port_list_xp();
				}
			}
		}
	
		/// <summary>
		/// CE Specific
		/// </summary>
		public bool InfraRed
		{
			// Takes effect only on CE: the value is stored so Enabled reapplies it on open, and it
			// is applied at once if the port is already open. On other platforms the value is
			// ignored.
			set
			{
				if (Win32.Platform == Platform.WinCE)
				{
					m_infra_red = value;
					if (m_check_port_enabled(false))
					{
						if (!Win32.EscapeCommFunction(m_handle, value ? Win32.SETIR : Win32.CLRIR))
						{
							m_throw(Win32.GetLastError() + ": Error enabling IR");
						}
					}
				}
			}
		}

		public bool Break
		{
			set
			{
				m_check_port_enabled(true);
				if (!Win32.EscapeCommFunction(m_handle, value ? Win32.SETBREAK : Win32.CLRBREAK))
				{
					m_throw(Win32.GetLastError() + ": Error setting break");
				}
			}
		}

		/// <summary>
		/// When set, events run on this control's thread through Invoke, so a form can touch its
		/// controls from handlers; it cannot change while the port is open.
		/// </summary>
		public Control Parent
		{
			set
			{
				if (Enabled)
				{
					m_throw("Cannot set Parent when port is enabled");
				}
				m_parent = value;
			}
			get
			{
				return m_parent;
			}
		}


		public bool DSR
		{
			// While closed, returns the value captured when the port was opened (XP only). While
			// open, it tests the MS_DSR_ON bit (0x20) of the modem status; the other line getters
			// use 0x10 for CTS, 0x40 for ring and 0x80 for carrier detect.
			get
			{
				if (!m_check_port_enabled(false))
				{
					return m_old_dsr;
				}
				else
				{
					int modemstat = 0;
					if (!Win32.GetCommModemStatus(m_handle, ref modemstat))
					{
						m_throw(Win32.GetLastError() + ": Error reading DSR");
					}
					bool res = !((modemstat & 0x20) == 0x00);
					return res;
				}
			}
		}

		public bool CTS
		{
			get
			{
				if (!m_check_port_enabled(false))
				{
					return m_old_cts;
				}
				else
				{
					int modemstat = 0;
					if (!Win32.GetCommModemStatus(m_handle, ref modemstat))
					{
						m_throw(Win32.GetLastError() + ": Error reading CTS");
					}
					bool res = !((modemstat & 0x10) == 0x00);
					return res;
				}
			}
		}

		public bool RI
		{
			get
			{
				if (!m_check_port_enabled(false))
				{
					return m_old_ri;
				}
				else
				{
					int modemstat = 0;
					if (!Win32.GetCommModemStatus(m_handle, ref modemstat))
					{
						m_throw(Win32.GetLastError() + ": Error reading RI");
					}
					bool res = !((modemstat & 0x40) == 0x00);
					return res;
				}
			}
		}

		public bool DCD
		{
			get
			{
				if (!m_check_port_enabled(false))
				{
					return m_old_dcd;
				}
				else
				{
					int modemstat = 0;
					if (!Win32.GetCommModemStatus(m_handle, ref modemstat))
					{
						m_throw(Win32.GetLastError() + ": Error reading DCD");
					}
					bool res = !((modemstat & 0x80) == 0x00);
					return res;
				}
			}
		}

		public bool RTS
		{
			// Refused while RTS handshaking is selected; otherwise the value is stored and sent to
			// the line at once only when the port is open.
			set
			{
				if ((m_handshake & Handshake.RTS) == Handshake.RTS)
				{
					m_throw("Cannot set RTS when RTS handshake enabled");
				}
				m_rts = value;
				if (Enabled)
				{
					if (!Win32.EscapeCommFunction(m_handle, value ? Win32.SETRTS : Win32.CLRRTS))
					{
						m_throw(Win32.GetLastError() + ": Error setting RTS");
					}
				}
			}
		}

		public bool DTR
		{
			// The stored value is reapplied by Enabled on open unless DTR handshaking is selected,
			// in which case the DCB controls the line.
			set
			{
				if ((m_handshake & Handshake.DTR) == Handshake.DTR)
				{
					m_throw("Cannot set DTR when DTR handshake enabled");
				}
				m_dtr = value;
				if (Enabled)
				{
					if (!Win32.EscapeCommFunction(m_handle, value ? Win32.SETDTR : 
						Win32.CLRDTR))
					{
						m_throw(Win32.GetLastError() + ": Error setting DTR");
					}
				}
			}
		}

		public Handshake Handshake
		{
			// Write-only; like the other line settings below, it is stored and, when the port is
			// open, rewritten to the device through m_write_dcb.
			set 
			{ 
				m_handshake = value;
				if (Enabled)
				{
					m_write_dcb();
				}
			}
		}

		public int BaudRate
		{
			set
			{
				m_baud_rate = value;
				if (Enabled)
				{
					m_write_dcb();
				}
			}
			get
			{
				return m_baud_rate;
			}
		}

		public int ComPort
		{
			// Changing the port number requires a closed port, because the number is used only
			// when Enabled opens the device.
			set
			{
				if (Enabled)
				{
					m_throw("Com port is enabled!");
				}
				else
				{
					m_com_port = value;
				}
			}
			get
			{
				return m_com_port;
			}
		}

		public Parity Parity
		{
			set
			{
				m_parity = value;
				if (Enabled)
				{
					m_write_dcb();
				}
			}
			get
			{
				return m_parity;
			}
		}

		public StopBits StopBits
		{
			set
			{
				m_stop_bits = value;
				if (Enabled)
				{
					m_write_dcb();
				}
			}
			get
			{
				return m_stop_bits;
			}
		}

		public int ByteSize
		{
			set
			{
				m_byte_size = value;
				if (Enabled)
				{
					m_write_dcb();
				}
			}
			get
			{
				return m_byte_size;
			}
		}

		public bool Enabled
		{
			set
			{
				// The licence check runs before the open and close branches, so without an
				// accepted key even disabling throws.
				License.IsStandard();
				if (value && m_handle == IntPtr.Zero) // enable port
				{
					string p;
					// XP uses the device namespace path, which also reaches ports numbered above
					// 9; CE uses the "COMn:" form.
					if (Win32.Platform == Platform.WinXP)
					{
						p = "\\\\.\\COM" + m_com_port;
					}
					else
					{
						p = "COM" + m_com_port + ":";
					}

					int flags = 0x80; // FILE_ATTRIBUTE_NORMAL
					
					// Overlapped I/O is requested only on XP.
					if (Win32.Platform == Platform.WinXP)
					{
						flags |= Win32.FILE_FLAG_OVERLAPPED;
					}
	
					m_handle = Win32.CreateFile(
						p, // port name
						unchecked((int)0xC0000000), // GENERIC_READ | GENERIC_WRITE
						0, // exclusive access
						IntPtr.Zero, // no security
						3, // OPEN_EXISTING
						flags,
						IntPtr.Zero); // null template
					
					// Win32.CreateFile failed, throw exception.
					if (m_handle == Win32.INVALID_HANDLE_VALUE)
					{
						// The handle is reset to zero first, so Enabled stays false whichever
						// exception is thrown next. Share mode 0 opens the port exclusively, so
						// access denied means another handle holds it.
						m_handle = IntPtr.Zero;
						int err = Win32.GetLastError();

						switch(err)
						{
							case Win32.FILE_NOT_FOUND:
							case 55: // ERROR_DEV_NOT_EXIST
								m_throw("Port does not exist");
								break;									
							case Win32.ERROR_ACCESS_DENIED:
								m_throw("Port in use");
								break;
							default:
								m_throw("Could not open port");
								break;
						}
					}

					// If any setup step throws, the handle is closed and zeroed before rethrowing,
					// leaving the port disabled.
					try
					{
						m_write_dcb();
						m_write_commtimeouts();
						if (m_infra_red)
						{
							InfraRed = true;
						}

						if ((m_handshake & Handshake.DTR) != Handshake.DTR)
						{
							DTR = m_dtr; // the DCB hands DTR to the handshake otherwise
						}
					}
					catch (Exception e)
					{
						Win32.CloseHandle(m_handle);
						m_handle = IntPtr.Zero;
						throw e;
					}

					// Snapshots the line states so the line getters can still return them after
					// the port closes.
					if (Win32.Platform == Platform.WinXP)
					{
						m_old_cts = CTS;
						m_old_dsr = DSR;
						m_old_ri = RI;
						m_old_dcd = DCD;
					}

					// Resets the countdown and parser, and clears events and writes left from the
					// previous session, before the reader can add new ones.
					m_countdown = m_timeout;

					m_parser.Reset();
					
					// Cleared before the reader starts, so events it raises are not dropped by
					// m_marshal_event.
					m_stop_read = false;
					
					Monitor.Enter(m_lock);
					m_dispatch_list.Clear();
					m_write_list.Clear();
					Monitor.Exit(m_lock);

					m_read_started_ev.Reset();
					m_read_ended_ev.Reset();

					// The setter returns only after the reader sets m_read_started_ev, so callers
					// can use the port immediately.
					m_read_thread = new Thread(new ThreadStart(m_read_func));
					// Do reads as quickly as possible
					m_read_thread.Priority = ThreadPriority.AboveNormal; 
					m_read_thread.Start();

					// wait until reader thread has started
					m_read_started_ev.WaitOne();

				}
				else if (!value && m_handle != IntPtr.Zero) // Disable port
				{
					// signal read thread to stop
					m_stop_read = true;
					// wait for read thread to stop
					m_read_ended_ev.WaitOne();
					// The wait above ends when m_close_port sets m_read_ended_ev after zeroing
					// m_handle, so by this point Enabled reads false.
					m_read_ended_ev.Reset();
				}
			}
			get
			{
				return m_handle != IntPtr.Zero;
			}
		}

		/// <summary>
		/// Setters take m_lock because the parser is shared with the reader thread; the trigger
		/// getters read without it.
		/// </summary>
		public string StartTrigger
		{
			set
			{
				Monitor.Enter(m_lock);
				m_parser.StartTrigger = value;
				Monitor.Exit(m_lock);
			}
			get
			{
				return m_parser.StartTrigger;
			}
		}

		public string EndTrigger
		{
			set
			{
				Monitor.Enter(m_lock);
				m_parser.EndTrigger = value;
				Monitor.Exit(m_lock);
			}
			get
			{
				return m_parser.EndTrigger;
			}
		}

		public int BufferSize
		{
			set
			{
				Monitor.Enter(m_lock);
				m_parser.BufferSize = value;
				Monitor.Exit(m_lock);
			}
			get
			{
				int ret;
				Monitor.Enter(m_lock);
				ret = m_parser.BufferSize;
				Monitor.Exit(m_lock);
				return ret;
			}
		}

		/// <summary>
		/// Set in milliseconds; it also restarts the OnRead timeout countdown. Read reuses this
		/// value for its own wait.
		/// </summary>
		public int Timeout
		{
			set
			{
				m_timeout = value;
				m_countdown = m_timeout;
			}
			get
			{
				return m_timeout;
			}
		}

		/// <summary>
		/// m_write_lock serialises callers so m_bytes_written belongs to this call. Null or empty
		/// data returns 0 without queuing anything. When OnWritten is registered, the call returns
		/// 0 at once and the count arrives through that event instead.
		/// </summary>
		public int Write(string Data)
		{
			m_check_port_enabled(true);
			Monitor.Enter(m_write_lock);
			int nbrWritten = 0;

			if (Data != null && Data.Length > 0)
			{
				Monitor.Enter(m_lock);
				m_write_list.Add(Data);
				Monitor.Exit(m_lock);
				m_write_ev.Set();

				if (OnWritten == null) // wait until data is sent if OnWritten not registered
				{
					m_written_ev.WaitOne();
					nbrWritten = m_bytes_written;
				}
			}
			Monitor.Exit(m_write_lock);
			return nbrWritten;
		}

		public void Purge()
		{
			Purge(true, true);
		}

		/// <summary>
		/// Purge(false, false) leaves the action at 0 and still blocks until m_purged_ev is set.
		/// </summary>
		public void Purge(bool InBuf, bool OutBuf)
		{
			m_check_port_enabled(true);
			m_purge_action = 0;
			if (InBuf == true)
				m_purge_action = Win32.PURGE_RXCLEAR;
			if (OutBuf == true)
				m_purge_action |= Win32.PURGE_TXCLEAR;

			m_purged_ev.WaitOne();
		}

		/// <summary>
		/// Throws when OnRead is registered. m_read_lock serialises concurrent Read calls, because
		/// each one rewrites the shared parser settings; BufferSize 0 puts the parser in trigger
		/// mode.
		/// </summary>
		public string Read(string StartTrigger, string EndTrigger, int Timeout)
		{
			m_check_port_enabled(true);
			if (OnRead != null)
			{
				m_throw("OnRead and Read cannot be used at the same time!");
			}

			Monitor.Enter(m_read_lock);
			BufferSize = 0;
			this.StartTrigger = StartTrigger;
			this.EndTrigger = EndTrigger;
			this.Timeout = Timeout;
			string ret = m_read();
			Monitor.Exit(m_read_lock);

			return ret;
		}

		/// <summary>
		/// Accepts a size of 0 to 1024 and clears both triggers, so a packet is defined by its size
		/// alone.
		/// </summary>
		public string Read(int BufferSize, int Timeout)
		{
			m_check_port_enabled(true);

			if (BufferSize < 0 || BufferSize > 1024)
			{
				m_throw("BufferSize must be a value between 0 and 1024");
			}

			if (OnRead != null)
			{
				m_throw("OnRead and Read cannot be used at the same time!");
			}

			Monitor.Enter(m_read_lock);
			this.BufferSize = BufferSize;
			this.Timeout = Timeout;
			StartTrigger = null;
			EndTrigger = null;

			string ret = m_read();
			Monitor.Exit(m_read_lock);

			return ret;
		}

		/// <summary>
		/// Parses under m_lock, and when no packet is ready waits on m_noevents_read_ev, then tries
		/// again. It returns null only after the timer has fired and a final parse has found
		/// nothing. The timer is stopped on every exit path.
		/// </summary>
		private string m_read()
		{
			string packet = null;

			m_noevents_read_ev.Reset();
			
			// Timeout singals read timeout if no data arrived within timeout.
			// Set timeout to -1 for no timeout.
			m_noevents_read_timeout = false;
			// Starts a one-shot timer (period -1); a Timeout of zero or less gives due time -1, so
			// the wait has no limit.
			m_noevents_read_timer.Change(Timeout > 0 ? Timeout : -1, -1);
			
			do
			{
				Monitor.Enter(m_lock);
				packet = m_parser.Parse();
				Monitor.Exit(m_lock);
			
				if (packet != null)
				{
					break;
				}
				else
				{
					m_noevents_read_ev.WaitOne();
				}
			}
			while (!m_noevents_read_timeout);

			m_noevents_read_timer.Change(-1, -1); // Disable timer

			return packet;
		}

		/// <summary>
		/// Runs on a thread-pool thread; the flag is set before the event so the woken loop sees
		/// the timeout.
		/// </summary>
		private void m_read_timeout(object dummy)
		{
			m_noevents_read_timeout = true;
			m_noevents_read_ev.Set();
		}

		/// <summary>
		/// Converts the whole array; a null array throws when its Length is read.
		/// </summary>
		public static string ByteArrayToString(byte[] Data)
		{
			return SerialParser.ByteArrayToString(Data, Data.Length);
		}

		public static byte[] StringToByteArray(string Data)
		{
			return SerialParser.StringToByteArray(Data);
		}

		/// <summary>
		/// Returns false when the port is closed, or throws instead when throw_error is true.
		/// </summary>
		private bool m_check_port_enabled(bool throw_error)
		{
			if (!Enabled)
			{
				if (throw_error)
				{
					m_throw("Com port not enabled!");
				}

				return false;
			}

			return true;
		}

		/// <summary>
		/// Stops the writer and wakes it for one last pass before the handle closes, then sets
		/// m_read_ended_ev last, which releases the Enabled setter waiting in the disable branch.
		/// </summary>
		private void m_close_port()
		{
			m_stop_write = true;
			m_write_ev.Set(); // One more pass of the write loop

			Win32.CloseHandle(m_handle);
			m_handle = IntPtr.Zero;
			m_read_ended_ev.Set(); // Signal read loop-ends
		}

		/// <summary>
		/// Drains the queue front to back, releasing m_lock while each event runs; a handler
		/// invoked on the UI thread that sets a trigger or BufferSize needs m_lock and would block
		/// forever if the lock were held. Invoke is synchronous, so events are delivered one at a
		/// time and in order.
		/// </summary>
		private void m_dispatch_func()
		{
			CallbackWrapper data = null;
			int count;
			bool responding = true;

			while (responding)
			{
				m_dispatch_ev.WaitOne();

				// The stop flag is checked only when the thread wakes, which is why Dispose sets
				// m_dispatch_ev after setting the flag.
				if (m_stop_dispatch)
				{
					responding = false;
				}
				else
				{
					Monitor.Enter(m_lock);
					count = m_dispatch_list.Count;

					while (count > 0)
					{
						data = (CallbackWrapper)m_dispatch_list[0];
						m_dispatch_list.Remove(data);
						Monitor.Exit(m_lock);

						if (m_parent != null)
						{
							m_parent.Invoke(new EventHandler(data.ChangeToMainThread));
							Thread.Sleep(0); // Ensure message is sent
						}
						else
						{
							DoEvent(data);
						}

						Monitor.Enter(m_lock);
						count = m_dispatch_list.Count;
					}

					Monitor.Exit(m_lock);
				}
			}
		}

		/// <summary>
		/// Drops the event while the port is disabled, so nothing is queued after the reader has
		/// been told to stop.
		/// </summary>
		private void m_marshal_event(CallbackWrapper wrapper)
		{
			if (m_stop_read)
			{
				return;
			}

			Monitor.Enter(m_lock);
			m_dispatch_list.Add(wrapper);
			Monitor.Exit(m_lock);
			m_dispatch_ev.Set();
		}

		/// <summary>
		/// Checks m_stop_read again because the port may have been disabled while the wrapper was
		/// waiting in the queue.
		/// </summary>
		internal void DoEvent(CallbackWrapper callback)
		{
			if (m_stop_read)
			{
				return;
			}

			if (callback.DoOnRead)
			{
				OnRead(callback.StringData);
			}
			else if (callback.DoOnWritten)
			{
				OnWritten(callback.IntData);
			}
			else if (callback.DoOnCTS)
			{
				OnCTS(callback.BoolData);
			}
			else if (callback.DoOnDCD)
			{
				OnDCD(callback.BoolData);
			}	
			else if (callback.DoOnDSR)
			{
				OnDSR(callback.BoolData);
			}	
			else if (callback.DoOnRI)
			{
				OnRI(callback.BoolData);
			}	
			else if (callback.DoOnForceClose)
			{
				OnForceClose(callback.IntData);
			}	
		}

		/// <summary>
		/// Only counts down while OnRead is registered and the countdown is positive. For example,
		/// Timeout 500 goes to 300, 100 and then -100, so the third call fires OnRead(null), and
		/// later calls return early until the countdown is reloaded. A Timeout of 0 never fires.
		/// </summary>
		private void m_check_timeout()
		{
			if (OnRead == null)
			{
				return;
			}
			int countdown;

			Monitor.Enter(m_lock);
			if (m_countdown <= 0)
			{
				Monitor.Exit(m_lock);
				return;
			}
			m_countdown -= SERIAL_TIMEOUT;
			countdown = m_countdown;
			Monitor.Exit(m_lock);

			if (countdown <= 0)
			{
				CallbackWrapper wrapper = new CallbackWrapper(this);
				wrapper.DoOnRead = true;
				wrapper.StringData = null;
				m_marshal_event(wrapper);
			}
		}

		/// <summary>
		/// Each value under SerialComm is a name such as "COM3"; the first three characters are
		/// skipped and the leading digits parsed. Zero or unparsable results are left out, and
		/// names shorter than three characters throw inside the try and are skipped.
		/// </summary>
		private static byte[] m_port_list_xp()
		{
			RegKey key = new RegKey(RegKey.HKEY_LOCAL_MACHINE);
			RegKey subkey = key.OpenSubKey("Hardware\\DeviceMap\\SerialComm", true);

			if (subkey == null)
			{
				key.Dispose();
				return new byte[0];
			}

			string[] values = subkey.GetValueNames();
			int num_values = values.Length;
			ArrayList arrlist = new ArrayList();
			string part;
			object qresult = null;
			byte port = 0;
			int i;
			for (i = 0; i < num_values; i++)
			{
				qresult = subkey.GetValue(values[i]);
				if (qresult != null)
				{
					try
					{
						part = qresult.ToString();
						part = part.Substring(3);
						port = (byte)m_string_to_int(part);
						if (port != 0)
						{
							arrlist.Add(port);
						}	
					}
					catch (Exception){}
				}
			}
	
			arrlist.Sort();
			byte[] ret_arr = (byte[])arrlist.ToArray(typeof(byte));

			key.Dispose();
			subkey.Dispose();

			return ret_arr;
		}

		/// <summary>
		/// Scans each active driver's "Name" value and keeps those starting with "COM" in any case,
		/// parsing only the single character after it, so "COM1:" gives 1. Unlike the XP list, 0 is
		/// not filtered out.
		/// </summary>
		private static byte[] m_port_list_ce()
		{
			RegKey key = new RegKey(RegKey.HKEY_LOCAL_MACHINE);
			RegKey subkey = key.OpenSubKey("Drivers\\Active", true);

			if (subkey == null)
			{
				key.Dispose();
				return new byte[0];
			}

			string[] subkeys = subkey.GetSubKeyNames();
			ArrayList arrlist = new ArrayList();
			RegKey subsubkey;

			string name;
			object qresult = null;
			byte port = 0;
			int i;
			for (i = 0; i < subkeys.Length; i++) 
			{
				subsubkey = subkey.OpenSubKey(subkeys[i], true);

				qresult = subsubkey != null ? subsubkey.GetValue("Name") : null; 
				name = qresult != null ? qresult.ToString() : null;

				if (name != null)
				{
					try
					{
						if (name.Substring(0, 3).ToUpper() == "COM")
						{
							name = name.Substring(3, 1);
							port = (byte)m_string_to_int(name);
							arrlist.Add(port);
						}	
					}
					catch (Exception){}
				}

				if (subsubkey != null) {
					subsubkey.Dispose();
				}
			}
			arrlist.Sort();
			
			byte[] ret_arr = (byte[])arrlist.ToArray(typeof(byte));

			key.Dispose();
			subkey.Dispose();

			return ret_arr;
		}

		/// <summary>
		/// Parses leading decimal digits and stops at the first non-digit, so "12:" gives 12; null,
		/// empty or non-numeric input gives 0. Overflow is not checked.
		/// </summary>
		static private int m_string_to_int(string s)
		{
			if (s != null)
			{
				int val = 0;
				int len = s.Length;

				if (len > 0)
				{
					char[] arr = s.ToCharArray();
					char ch;

					for (int i = 0; i < len; i++)
					{
						ch = arr[i];
						if (ch < '0' || ch > '9')
						{
							break;
						}
						val *= 10;
						val += ch - '0';
					}
				}
				return val;
			}
			else
			{
				return 0;
			}
		}

		/// <summary>
		/// All Port errors surface as plain Exception with the given message.
		/// </summary>
		private void m_throw(string msg)
		{
			throw new Exception(msg);
		}
	}
}
