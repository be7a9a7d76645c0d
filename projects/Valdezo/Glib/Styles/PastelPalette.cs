/*
 * Supplies twelve colors built from the RGB levels 153, 204 and 255, returned as a new array on
 * each GetColor call.
 */
using System.Drawing;

namespace Valdezo.Glib.Styles
{
	public class PastelPalette : ColorPalette
	{
		public PastelPalette()
		{
		}

		protected override Color[] GetColor()
		{
			Color[] list = {Color.FromArgb(204,204,255),Color.FromArgb(204,255,255),Color.FromArgb(204,255,204),
								   Color.FromArgb(255,255,204),Color.FromArgb(255,204,204),Color.FromArgb(255,204,255),
								   Color.FromArgb(204,153,153),Color.FromArgb(204,204,153),Color.FromArgb(153,204,153),
								   Color.FromArgb(153,204,204),Color.FromArgb(153,153,204),Color.FromArgb(204,153,204)};
			return list;
		}
	}
}
