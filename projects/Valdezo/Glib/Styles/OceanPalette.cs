/*
 * Gives the base palette nine blue shades. They are cached on first read of Palettes and cannot be
 * replaced by assignment.
 */
using System.Drawing;

namespace Valdezo.Glib.Styles
{
	public class OceanPalette : ColorPalette
	{
		public OceanPalette()
		{
		}

		protected override Color[] GetColor()
		{
			// Blues, from light sky tones to deep blue.
			Color[] list = {Color.FromArgb(176,226,255),Color.FromArgb(135,206,255),Color.FromArgb(0,154,205),
								   Color.FromArgb(0,191,255),Color.FromArgb(99,184,255),Color.FromArgb(30,144,255),Color.FromArgb(0,0,238),
								   Color.FromArgb(67,110,238),Color.FromArgb(131,111,255)};
			return list;
		}
	}
}
