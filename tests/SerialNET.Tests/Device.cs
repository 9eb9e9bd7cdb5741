using System;
using System.IO;
using System.Reflection;
using SerialNET;

/// <summary>
/// Plays the device side of a port through the Win32 stand-in's folder, and sets SerialNET's
/// licence state for the tests that begin behind the licence check.
/// </summary>
public sealed class Device : IDisposable
{
	public static readonly string Folder = Path.Combine(Path.GetTempPath(), "serialnet-tests");
	public readonly int ComPort;
	private readonly string m_path;

	public Device(int comPort)
	{
		Directory.CreateDirectory(Folder);
		Environment.SetEnvironmentVariable("SERIALNET_PORTS", Folder);
		ComPort = comPort;
		m_path = Path.Combine(Folder, "COM" + comPort);
		File.WriteAllBytes(m_path, new byte[0]);
		File.Delete(m_path + ".out");
		SetLicensed(true);
	}

	public void Send(string data)
	{
		using (FileStream s = new FileStream(m_path, FileMode.Append, FileAccess.Write, FileShare.ReadWrite))
		{
			byte[] bytes = Port.StringToByteArray(data);
			s.Write(bytes, 0, bytes.Length);
		}
	}

	public string Received()
	{
		return File.Exists(m_path + ".out") ? Port.ByteArrayToString(File.ReadAllBytes(m_path + ".out")) : "";
	}

	public Port Open()
	{
		Port port = new Port();
		port.ComPort = ComPort;
		port.Enabled = true;
		return port;
	}

	public static void SetLicensed(bool licensed)
	{
		typeof(License).GetField("m_standard", BindingFlags.NonPublic | BindingFlags.Static).SetValue(null, licensed);
	}

	public void Dispose()
	{
		File.Delete(m_path);
	}
}
