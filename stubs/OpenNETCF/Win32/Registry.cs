// Stand-in for OpenNETCF.Win32.Registry: the device registry's HKEY_LOCAL_MACHINE, held in memory. Linux has
// no device manager, so HKLM\Drivers\Active lists what a device's would for the serial ports this machine
// has: the loopback ports of the OpenNETCF.IO.Serial.Port stand-in, COM1: to COM9:.

namespace OpenNETCF.Win32
{
	public class Registry
	{
		public static readonly RegistryKey LocalMachine = Build();

		static RegistryKey Build()
		{
			RegistryKey hklm = new RegistryKey();
			for (int n = 1; n <= 9; n++)
			{
				RegistryKey active = hklm.Create(@"Drivers\Active\" + (n + 20).ToString());
				active.Values["Name"] = "COM" + n + ":";
				active.Values["Key"] = @"Drivers\BuiltIn\Serial" + n;
				RegistryKey driver = hklm.Create(@"Drivers\BuiltIn\Serial" + n);
				driver.Values["Prefix"] = "COM";
				driver.Values["FriendlyName"] = "Loopback serial " + n;
			}
			return hklm;
		}
	}
}
