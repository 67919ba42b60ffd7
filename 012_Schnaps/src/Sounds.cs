using System;
using System.Runtime.InteropServices;
using HekkusNet;

namespace Schnaps
{
	/// <summary>
	/// Loads the sound effects from the Resources folder and plays them
	/// </summary>
	public class Sounds
	{
		/// <summary>
		/// One sound device plays every effect.
		/// </summary>
		private HekkusNet.HekkusSound Sound = new HekkusNet.HekkusSound();

		private HekkusNet.HekkusSoundFX slidingFx = new HekkusNet.HekkusSoundFX();
		private HekkusNet.HekkusSoundFX dealFx = new HekkusNet.HekkusSoundFX();
		private HekkusNet.HekkusSoundFX clickFx = new HekkusNet.HekkusSoundFX();
		private HekkusNet.HekkusSoundFX call20Fx = new HekkusNet.HekkusSoundFX();
		private HekkusNet.HekkusSoundFX call40Fx = new HekkusNet.HekkusSoundFX();
		private HekkusNet.HekkusSoundFX throwFx = new HekkusNet.HekkusSoundFX();
		private HekkusNet.HekkusSoundFX handOverFx = new HekkusNet.HekkusSoundFX();

		/// <summary>
		/// Each field is named for the sound the constructor loads into it; Throw's throwFx comes
		/// from Thorow.wav.
		/// </summary>
		public HekkusSoundFX Deal {
			get { return dealFx; }	
		}
		public HekkusSoundFX Sliding {
			get { return slidingFx; }	
		}
		public HekkusSoundFX Call20 {
			get { return call20Fx; }	
		}

		public HekkusSoundFX Call40 {
			get { return call40Fx; }	
		}

		public HekkusSoundFX Throw {
			get { return throwFx; }	
		}
		public HekkusSoundFX HandOver {
			get { return handOverFx; }	
		}
		public HekkusSoundFX Click {
			get { return clickFx; }	
		}
		/// <summary>
		/// Static, so switching it off silences every Sounds instance.
		/// </summary>
		private static bool on = true;

		[DllImport("CoreDll.DLL", EntryPoint="PlaySound", SetLastError=true)] //PlaySound system call
		private static extern int WCE_PlaySound(String szSound, IntPtr hMod, int flags);

		//Sound flags
		private enum Flags {
			SND_SYNC     	= 0x0000,  /* play synchronously (default) */
			SND_ASYNC 	= 0x0001,  /* play asynchronously */
			SND_NODEFAULT	= 0x0002,  /* silence (!default) if sound not found */
			SND_MEMORY	= 0x0004,  /* pszSound points to a memory file */
			SND_LOOP		= 0x0008,  /* loop the sound until next sndPlaySound */
			SND_NOSTOP	= 0x0010,  /* don't stop any currently playing sound */
			SND_NOWAIT	= 0x00002000, /* don't wait if the driver is busy */
			SND_ALIAS 	= 0x00010000, /* name is a registry alias */
			SND_ALIAS_ID	= 0x00110000, /* alias is a predefined id */
			SND_FILENAME	= 0x00020000, /* name is file name */
			/// <summary>
			/// Includes the SND_MEMORY bit: 0x00040004 is 0x40000 | 0x0004.
			/// </summary>
			SND_RESOURCE	= 0x00040004  /* name is resource name or atom */
		}

		public static bool On {
			get { return on; }
			set { on = value; }
		}
		
		public bool SoundsLoaded {
			get { return soundsLoaded; }
		}
		/// <summary>
		/// Starts true and is only ever cleared; one file that fails to load disables all playback.
		/// </summary>
		private bool soundsLoaded = true;

		public Sounds()
		{
			if (!slidingFx.LoadFile(@"Resources\sliding.wav"))
				soundsLoaded = false;
			if (!dealFx.LoadFile(@"Resources\deal.wav"))
				soundsLoaded = false;
			if (!clickFx.LoadFile(@"Resources\click.wav"))
				soundsLoaded = false;
			if (!call20Fx.LoadFile(@"Resources\20.wav"))
				soundsLoaded = false;
			if (!call40Fx.LoadFile(@"Resources\40.wav"))
				soundsLoaded = false;
			if (!throwFx.LoadFile(@"Resources\Thorow.wav"))
				soundsLoaded = false;
			if (!handOverFx.LoadFile(@"Resources\handover.wav"))
				soundsLoaded = false;
		}

		public void Play(HekkusSoundFX sound)
		{
			if (on && soundsLoaded) {
				// Open runs before every effect, at 22050 Hz; nothing plays when On is false or
				// any file failed to load.
				Sound.Open(22050, false);
				Sound.PlaySfx(sound);
			}
		}
	}
}
