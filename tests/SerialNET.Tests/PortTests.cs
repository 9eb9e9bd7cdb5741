/*
 * Exercises SerialNET's `Port` against the `Device` helper, which backs a COM number with a file
 * in a temporary folder. Bytes the test appends to that file reach the port, and what the port
 * writes can be read back with `Received`. Most tests build a `Device` first, so the port number
 * exists and the licence flag is on. They then open a `Port`, drive it, and assert on returned
 * data, exception messages and events. Events sent to a `Parent` form are collected by pumping the
 * message loop with `Pump`.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.Reflection;
using System.Threading;
using System.Windows.Forms;
using Microsoft.Win32;
using SerialNET;
using Xunit;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

/// <summary>
/// The assembly attribute above makes these tests run one at a time. They share the device folder,
/// the `SERIALNET_PORTS` variable and License's static licence field, so parallel tests would
/// disturb each other.
/// </summary>
public class PortTests
{
	/// <summary>
	/// Polls `until` every 10 ms for at most 5000 ms, running `Application.DoEvents` so messages
	/// queued to this thread are handled meanwhile. On timeout it just returns, and the caller's
	/// next assertion reports the failure.
	/// </summary>
	private static void Pump(Func<bool> until)
	{
		Stopwatch watch = Stopwatch.StartNew();
		while (!until() && watch.ElapsedMilliseconds < 5000)
		{
			Application.DoEvents();
			Thread.Sleep(10);
		}
	}

	/// <summary>
	/// Runs the action and returns the message of whatever exception it throws; `Assert.ThrowsAny`
	/// fails the test if nothing is thrown.
	/// </summary>
	private static string Message(Action action)
	{
		return Assert.ThrowsAny<Exception>(action).Message;
	}

	[Fact]
	public void OpensAndClosesWithItsSettingsAndSaysWhyNot()
	{
		using (Device device = new Device(3))
		using (Port port = new Port())
		{
			// a port left undisposed does not keep the program from ending
			Assert.True(((Thread)typeof(Port).GetField("m_dispatch_thread", BindingFlags.NonPublic | BindingFlags.Instance).GetValue(port)).IsBackground);
			// Only COM3 has a device file here, so COM4 is expected to fail on opening.
			port.ComPort = 4;
			Assert.Equal("Port does not exist", Message(() => port.Enabled = true));

			// The settings are given before `Enabled` so they apply when the port opens; the
			// asserts after opening check that they were kept.
			port.ComPort = 3;
			port.BaudRate = 4800;
			port.Parity = Parity.None;
			port.StopBits = StopBits.One;
			port.ByteSize = 7;
			port.Handshake = Handshake.None;
			port.Timeout = 1000;
			port.Enabled = true;
			Assert.True(port.Enabled);
			Assert.Equal(4800, port.BaudRate);
			Assert.Equal(7, port.ByteSize);
			// The number can't change while the port is open.
			Assert.Equal("Com port is enabled!", Message(() => port.ComPort = 2));

			using (Port other = new Port())
			{
				// A second `Port` on the number already held open is refused.
				other.ComPort = 3;
				Assert.Equal("Port in use", Message(() => other.Enabled = true));
			}

			port.Enabled = false;
			Assert.False(port.Enabled);
			Assert.Equal("Com port not enabled!", Message(() => port.Write("x")));
			// If the refused write above had kept the write lock, this thread's write would block
			// and `Join` would time out after 3 s.
			Thread writer = new Thread(() => { try { port.Write("x"); } catch (Exception) { } });
			writer.Start();
			Assert.True(writer.Join(3000)); // the refused write let go of the write lock
			Assert.Equal("Com port not enabled!", Message(() => port.Read(1, 100)));

			// closed, the port can be opened again
			port.Enabled = true;
			Assert.True(port.Enabled);
		}
	}

	[Fact]
	public void ReadsBySizeAndBetweenTriggersAndGivesNullOnTimeout()
	{
		using (Device device = new Device(1))
		using (Port port = device.Open())
		{
			// Reads by size take bytes in order, and bytes left over from one read stay for the
			// next: 8 bytes give "abc", then "defgh".
			device.Send("abcdefgh");
			Assert.Equal("abc", port.Read(3, 2000));
			Assert.Equal("defgh", port.Read(5, 2000));

			// Data arrives in two chunks 300 ms apart. The triggered read must therefore join
			// "$12" and "34*" across chunks, drop "xx" and "yy" outside the triggers, and return
			// each packet with its triggers.
			new Thread(() => { Thread.Sleep(300); device.Send("xx$12"); Thread.Sleep(300); device.Send("34*yy$5*"); }).Start();
			Assert.Equal("$1234*", port.Read("$", "*", 3000));
			Assert.Equal("$5*", port.Read("$", "*", 3000));

			Stopwatch watch = Stopwatch.StartNew();
			// Nothing is left to read, so a null result is expected after roughly the 500 ms
			// timeout; the range allows for scheduling delays.
			Assert.Null(port.Read(4, 500));
			Assert.InRange(watch.ElapsedMilliseconds, 400, 2000);
			Assert.Equal("BufferSize must be a value between 0 and 1024", Message(() => port.Read(1025, 100)));
		}
	}

	[Fact]
	public void RaisesOnReadBySizeAndTriggersAndOnTimeoutOnTheParentsThread()
	{
		using (Device device = new Device(1))
		using (Form parent = new Form())
		using (Port port = new Port())
		{
			// Reading `Handle` creates the form's window on the test thread before the form
			// becomes the port's `Parent`; the final assertion compares event threads with this
			// thread.
			IntPtr handle = parent.Handle;
			List<string> packets = new List<string>();
			List<int> threads = new List<int>();
			port.OnRead += (data) => { packets.Add(data); threads.Add(Thread.CurrentThread.ManagedThreadId); };
			port.Parent = parent;
			port.ComPort = 1;
			port.BufferSize = 4;
			port.Enabled = true;
			// Once an `OnRead` handler is attached, direct `Read` calls are refused.
			Assert.Equal("OnRead and Read cannot be used at the same time!", Message(() => port.Read(1, 100)));

			// With `BufferSize` 4, nine bytes give two full packets, "1234" and "5678". The ninth
			// byte never appears in the packets asserted after it.
			device.Send("123456789");
			Pump(() => packets.Count == 2);
			Assert.Equal(new[] { "1234", "5678" }, packets);

			// `BufferSize` 0 with triggers switches to trigger mode. "x" and "c" fall outside the
			// triggers and are dropped, and "<d" plus "e>" from two sends form "<de>".
			port.BufferSize = 0;
			port.StartTrigger = "<";
			port.EndTrigger = ">";
			device.Send("x<ab>c<d");
			device.Send("e>");
			Pump(() => packets.Count == 4);
			Assert.Equal(new[] { "1234", "5678", "<ab>", "<de>" }, packets);

			// With no further data, setting `Timeout` is expected to raise `OnRead` once more,
			// with null data.
			port.Timeout = 600;
			Pump(() => packets.Count == 5);
			Assert.Equal(5, packets.Count);
			Assert.Null(packets[4]);
			Assert.All(threads, id => Assert.Equal(Thread.CurrentThread.ManagedThreadId, id));
		}
	}

	[Fact]
	public void WritesToTheDeviceAndReportsTheCount()
	{
		using (Device device = new Device(1))
		using (Port port = device.Open())
		{
			// Without an `OnWritten` handler, `Write` returns the byte count directly.
			Assert.Equal(5, port.Write("hello"));
			Assert.Equal("hello", device.Received());

			int written = -1;
			port.OnWritten += (count) => written = count;
			// With an `OnWritten` handler, `Write` returns 0 and the count arrives through the
			// event. NUL and 0xFF are included to show each character goes out as one byte.
			Assert.Equal(0, port.Write("\u0000\u00ff!"));
			Pump(() => written >= 0);
			Assert.Equal(3, written);
			Assert.Equal("hello\u0000\u00ff!", device.Received());
		}
	}

	[Fact]
	public void PurgeDropsWhatIsUnread()
	{
		using (Device device = new Device(1))
		using (Port port = device.Open())
		{
			device.Send("old");
			// The pause lets "old" reach the port before `Purge` drops it, so the read then sees
			// only "new".
			Thread.Sleep(400);
			port.Purge();
			device.Send("new");
			Assert.Equal("new", port.Read(3, 2000));
		}
	}

	[Fact]
	public void SetsTheOutputLinesAndReportsTheInputLines()
	{
		using (Device device = new Device(1))
		using (Port port = new Port())
		{
			// `Break` needs an open port.
			Assert.Equal("Com port not enabled!", Message(() => port.Break = true));
			List<string> changes = new List<string>();
			port.OnCTS += (state) => changes.Add("CTS " + state);
			port.OnDSR += (state) => changes.Add("DSR " + state);
			port.OnDCD += (state) => changes.Add("DCD " + state);
			port.OnRI += (state) => changes.Add("RI " + state);
			port.ComPort = 1;
			// Lines set before opening take effect on open. The asserts show the device side
			// answering DTR on DSR and DCD, and RTS on CTS, while RI stays low.
			port.DTR = true;
			port.RTS = false;
			port.Enabled = true;
			Assert.True(port.DSR);
			Assert.True(port.DCD);
			Assert.False(port.CTS);
			Assert.False(port.RI);

			port.RTS = true;
			Assert.True(port.CTS);
			port.DTR = false;
			Assert.False(port.DSR);
			Assert.False(port.DCD);
			// Toggling `Break` must raise no line events, so only the three changes from RTS and
			// DTR are expected.
			port.Break = true;
			port.Break = false;
			// The events may arrive in any order, so the list is sorted before comparing. RI never
			// changes, so it raises no event.
			Pump(() => changes.Count == 3);
			changes.Sort();
			Assert.Equal(new[] { "CTS True", "DCD False", "DSR False" }, changes);

			port.Enabled = false;
			// `Handshake` is set while the port is closed; with RTS and DTR handshaking on,
			// setting either line by hand is refused.
			port.Handshake = Handshake.RTS | Handshake.DTR;
			Assert.Equal("Cannot set RTS when RTS handshake enabled", Message(() => port.RTS = true));
			Assert.Equal("Cannot set DTR when DTR handshake enabled", Message(() => port.DTR = true));
			// with handshaking the device drives the lines, here on
			port.Enabled = true;
			// DTR was last set false and the later set was refused, so DSR reading true shows that
			// handshaking raised DTR.
			Assert.True(port.CTS);
			Assert.True(port.DSR);
		}
	}

	[Fact]
	public void ListsThePortsFromTheRegistry()
	{
		// This writes under `HKEY_LOCAL_MACHINE`, so the test needs rights to create that key.
		using (RegistryKey key = Registry.LocalMachine.CreateSubKey("Hardware\\DeviceMap\\SerialComm"))
		{
			key.SetValue("\\Device\\Serial7", "COM7");
			key.SetValue("\\Device\\Serial2", "COM2");
			key.SetValue("\\Device\\Serial0", "COM0");
			try
			{
				// Values were added in the order 7, 2, 0. The list is expected to hold 2 and 7 in
				// ascending order and to leave out COM0.
				byte[] ports = Port.List;
				Assert.Contains((byte)2, ports);
				Assert.Contains((byte)7, ports);
				Assert.DoesNotContain((byte)0, ports);
				Assert.True(Array.IndexOf(ports, (byte)2) < Array.IndexOf(ports, (byte)7));
			}
			finally
			{
				// The three values are removed even when an assertion fails, so they don't show up
				// in later runs.
				key.DeleteValue("\\Device\\Serial7");
				key.DeleteValue("\\Device\\Serial2");
				key.DeleteValue("\\Device\\Serial0");
			}
		}
	}

	[Fact]
	public void ConvertsEveryByteValueToAStringAndBack()
	{
		byte[] all = new byte[256];
		for (int i = 0; i < 256; i++)
		{
			all[i] = (byte)i;
		}
		// All 256 byte values map to 256 characters and back unchanged, so the conversion is one
		// character per byte and loses nothing.
		string text = Port.ByteArrayToString(all);
		Assert.Equal(256, text.Length);
		Assert.Equal(all, Port.StringToByteArray(text));
	}

	[Fact]
	public void WillNotOpenWithoutALicence()
	{
		using (Device device = new Device(1))
		{
			Port port = new Port();
			// The licence is turned off only after the `Device` constructor has turned it on. It
			// is turned back on at the end, because later tests rely on it.
			Device.SetLicensed(false);
			port.ComPort = 1;
			Assert.Equal("You need at least a SerialTools Standard License", Message(() => port.Enabled = true));
			Assert.False(port.Enabled);
			port.Dispose();
			Device.SetLicensed(true);
		}
	}
}
