// Stand-in for HekkusNet.HekkusSoundFX: one sound effect loaded from a .wav file.
using System;
using System.IO;

namespace HekkusNet
{
	public class HekkusSoundFX
	{
		internal byte[] Data;

		/// <summary>
		/// Loads a RIFF/WAVE file; a relative path is taken from the program's folder. False when the file is
		/// missing or is not a wave file.
		/// </summary>
		public bool LoadFile(string fileName)
		{
			string path = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, fileName.Replace('\\', Path.DirectorySeparatorChar));
			try
			{
				byte[] data = File.ReadAllBytes(path);
				if (data.Length < 12 || data[0] != 'R' || data[1] != 'I' || data[2] != 'F' || data[3] != 'F' || data[8] != 'W' || data[9] != 'A')
					return false;
				Data = data;
				return true;
			}
			catch (IOException)
			{
				return false;
			}
		}
	}
}
