// Stand-in for OpenNETCF.Win32.RegistryKey: one key of the in-memory registry of the Registry stand-in.
using System;
using System.Collections.Generic;

namespace OpenNETCF.Win32
{
	public class RegistryKey : IDisposable
	{
		readonly SortedDictionary<string, RegistryKey> subKeys = new SortedDictionary<string, RegistryKey>(StringComparer.OrdinalIgnoreCase);
		internal readonly Dictionary<string, object> Values = new Dictionary<string, object>(StringComparer.OrdinalIgnoreCase);

		internal RegistryKey Create(string path)
		{
			RegistryKey key = this;
			foreach (string name in path.Split('\\'))
			{
				RegistryKey sub;
				if (!key.subKeys.TryGetValue(name, out sub))
					key.subKeys[name] = sub = new RegistryKey();
				key = sub;
			}
			return key;
		}

		/// <summary>Null when the key does not exist, as on the device.</summary>
		public RegistryKey OpenSubKey(string name, bool writable)
		{
			RegistryKey key = this;
			foreach (string part in name.Split(new char[] { '\\' }, StringSplitOptions.RemoveEmptyEntries))
				if (!key.subKeys.TryGetValue(part, out key))
					return null;
			return key;
		}

		public string[] GetSubKeyNames()
		{
			string[] names = new string[subKeys.Count];
			subKeys.Keys.CopyTo(names, 0);
			return names;
		}

		public object GetValue(string name, object defaultValue)
		{
			object value;
			return Values.TryGetValue(name, out value) ? value : defaultValue;
		}

		/// <summary>
		/// Close frees nothing in this stub, so the key stays usable, whereas a device key's Close
		/// releases its handle.
		/// </summary>
		public void Close()
		{
		}

		public void Dispose()
		{
		}
	}
}
