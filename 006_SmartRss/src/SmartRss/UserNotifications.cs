using System;

namespace SmartRss
{
	/// <summary>
	/// The device's notification service. Here a notice is written to standard error, and
	/// "start the program at a time" is not available (handle 0).
	/// </summary>
	public class UserNotifications
	{
		public static void NotifyDialog(string title, string msg, DateTime when)
		{
			Console.Error.WriteLine(title + ": " + msg);
		}

		public static int RunApplication(string exe, string args, DateTime when)
		{
			return 0;
		}

		public static void ClearNotification(int handle)
		{
		}
	}
}
