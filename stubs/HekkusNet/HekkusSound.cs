// Stand-in for HekkusNet.HekkusSound: the sound device. This machine has no speaker, so an opened device
// takes loaded effects and plays them silently.
using System;

namespace HekkusNet
{
	public class HekkusSound
	{
		bool open;

		public bool Open(int frequency, bool stereo)
		{
			open = frequency > 0;
			return open;
		}

		public bool PlaySfx(HekkusSoundFX sfx)
		{
			return open && sfx != null && sfx.Data != null;
		}
	}
}
