using System;
using System.IO;
using System.Media;

namespace ZALDETIA.SchedulerNET.BarCoding
{
    /// <summary>The scan screens' sound signal (written from its callers).</summary>
    public static class Scanning
    {
        /// <summary>Plays the sound (a WAV stream, such as Properties.Resources.Warning) once, without waiting.</summary>
        public static void MessageBeep(Stream Sound)
        {
            try
            {
                Sound.Position = 0;
                new SoundPlayer(Sound).Play();
            }
            catch (Exception)
            {
                // A machine without a sound device scans on silently.
            }
        }
    }
}
