/*
 * Wraps a Microsoft.Win32 RegistryKey so callers can open a base hive, go down into subkeys, and
 * read value names, values and subkey names. Each opened subkey gets its own RegKey, which closes
 * its key on Dispose and must be disposed separately.
 */
using System;
using Microsoft.Win32;

namespace SerialNET
{
	/// <summary>
	/// The registry key that Port.List reads its ports from.
	/// </summary>
	internal class RegKey : IDisposable
	{
		internal const int HKEY_LOCAL_MACHINE = unchecked((int)0x80000002);

		private RegistryKey m_key;

		internal RegKey(int Root)
		{
			m_key = RegistryKey.OpenBaseKey((RegistryHive)Root, RegistryView.Default);
		}

		private RegKey(RegistryKey key)
		{
			m_key = key;
		}

		internal RegKey OpenSubKey(string Name, bool Writable)
		{
			RegistryKey key = m_key.OpenSubKey(Name, Writable);
			// A missing subkey gives null, not a wrapper, so callers must check before use.
			return key == null ? null : new RegKey(key);
		}

		internal string[] GetValueNames()
		{
			return m_key.GetValueNames();
		}

		internal object GetValue(string Name)
		{
			return m_key.GetValue(Name);
		}

		internal string[] GetSubKeyNames()
		{
			return m_key.GetSubKeyNames();
		}

		public void Dispose()
		{
			m_key.Close();
		}
	}
}
