using System;
using System.Diagnostics;
using System.IO;
using System.Windows.Forms;

namespace SmartRss
{
	/// <summary>
	/// The device helpers the program calls, done with what the desktop has.
	/// </summary>
	public class WinApi
	{
		/// <summary>
		/// The phone keypad's input mode; a desktop keyboard types digits as they are, so nothing to set.
		/// </summary>
		public static void SetInputMode(Control control, InputMode mode)
		{
		}

		public static void ShowDropDown(ComboBox combo)
		{
			combo.DroppedDown = true;
		}

		/// <summary>
		/// Free bytes on the drive that holds path; long.MaxValue when it cannot be told (it runs
		/// on the download watch thread, so it never throws).
		/// </summary>
		public static long GetFreeStorageSpace(string path)
		{
			try
			{
				string full = Path.GetFullPath(path.Replace('\\', Path.DirectorySeparatorChar));
				DriveInfo best = null;
				foreach (DriveInfo d in DriveInfo.GetDrives())
				{
					if (d.IsReady && full.StartsWith(d.RootDirectory.FullName) && (best == null || d.RootDirectory.FullName.Length > best.RootDirectory.FullName.Length))
						best = d;
				}
				return best == null ? long.MaxValue : best.AvailableFreeSpace;
			}
			catch
			{
				return long.MaxValue;
			}
		}

		/// <summary>
		/// Opens file with the program the desktop associates with it.
		/// </summary>
		public static bool ShellExecFile(string file)
		{
			return Start(Environment.OSVersion.Platform == PlatformID.Unix ? "xdg-open" : file, Environment.OSVersion.Platform == PlatformID.Unix ? file : "");
		}

		/// <summary>
		/// Starts player with file as its argument.
		/// </summary>
		public static bool ShellExecFile(string player, string file)
		{
			return Start(player, file);
		}

		private static bool Start(string program, string file)
		{
			try
			{
				ProcessStartInfo info = new ProcessStartInfo(program.Replace('\\', Path.DirectorySeparatorChar), "\"" + file.Replace('\\', Path.DirectorySeparatorChar) + "\"");
				info.UseShellExecute = false;
				Process.Start(info);
				return true;
			}
			catch (Exception e)
			{
				Helper.ErrorMsg("Cannot start " + program + ": " + e.Message, "SmartRss");
				return false;
			}
		}
	}
}
