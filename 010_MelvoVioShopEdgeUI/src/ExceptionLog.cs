using System;
using System.IO;
using System.Reflection;
using System.Windows.Forms;
using MelvoVio.ShopEdge.OM;

namespace MelvoVio.ShopEdge.UI
{
	/// <summary>
	/// Summary description for ExceptionLog.
	/// </summary>
	public class ExceptionLog
	{
		public static void Log(Exception e)
		{
			try
			{
                // Only the exception message is appended, one per line, with no time or stack
                // trace.
                string logFile = Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location) + @"\ErrorLog.txt";
                string entry = e.Message+"\n";
                if (!File.Exists(logFile))
                    File.Create(logFile).Close();
                //Create a File Stream Object
                StreamWriter fileWriterStream = File.AppendText(logFile);
                //Write the Log to the file
                fileWriterStream.Write(entry);
                // Close the StreamWriter
                fileWriterStream.Close();
			}
			catch (Exception ex)
			{
				// A failure to log is shown to the user and never rethrown.
				MessageBox.Show("Exception could not be logged \n" + ex.Message, Config.ApplicationName);
			}
		}

	}
}
