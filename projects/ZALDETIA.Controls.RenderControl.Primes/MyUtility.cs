using System.Drawing;

namespace ZALDETIA.Controls.RenderControl.Primes
{
    /// <summary>Helpers for exporting drawings.</summary>
    public static class MyUtility
    {
        /// <summary>The AutoCAD color index of a color (1 red to 7 white/black); 7 for others.</summary>
        public static string Color2ACI(Color Source)
        {
            int argb = Source.ToArgb() & 0xFFFFFF;
            switch (argb)
            {
                case 0xFF0000: return "1";
                case 0xFFFF00: return "2";
                case 0x00FF00: return "3";
                case 0x00FFFF: return "4";
                case 0x0000FF: return "5";
                case 0xFF00FF: return "6";
                default: return "7";
            }
        }
    }
}
