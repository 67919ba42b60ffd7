/*
 * Holds a sound read fully into memory and plays, loops or stops it through the Windows CE
 * PlaySound call. The static Enabled switch turns all three actions into no-ops.
 */
using System;
using System.Windows.Forms;
using System.Runtime.InteropServices;
namespace StopWatch
{
    public class Sound
    {
        /// <summary>
        /// Whole sound file contents, passed as the sound argument together with SND_MEMORY.
        /// </summary>
        private byte[] soundBytes;
        [DllImport("CoreDll.DLL", EntryPoint = "PlaySound", SetLastError = true)]
        private static extern int WCE_PlaySoundBytes(byte[] szSound, IntPtr hMod, int flags);
        public Sound(System.IO.Stream soundStream)
        {
            soundBytes = new byte[soundStream.Length];
            soundStream.Read(soundBytes, 0, (int)soundStream.Length);
        }
        private enum Flags
        {
            SND_SYNC = 0x0000,
            SND_ASYNC = 0x0001,
            SND_NODEFAULT = 0x0002,
            SND_MEMORY = 0x0004,
            SND_LOOP = 0x0008,
            SND_NOSTOP = 0x0010,
            SND_NOWAIT = 0x00002000,
            SND_ALIAS = 0x00010000,
            SND_ALIAS_ID = 0x00110000,
            SND_FILENAME = 0x00020000,
            SND_RESOURCE = 0x00040004
        }
        public static bool Enabled = true;
        public void Play()
        {
            if (Enabled)
                WCE_PlaySoundBytes(soundBytes, IntPtr.Zero, (int)(Flags.SND_MEMORY | Flags.SND_ASYNC));
        }
        public void Loop()
        {
            if (Enabled)
                WCE_PlaySoundBytes(soundBytes, IntPtr.Zero, (int)(Flags.SND_MEMORY | Flags.SND_ASYNC | Flags.SND_LOOP));
        }
        public void Stop()
        {
            if (Enabled)
                WCE_PlaySoundBytes(null, IntPtr.Zero, (int)Flags.SND_MEMORY);
        }
    }
}
