/*
 * A fixed four-colour palette, cached by the base on its first read.
 */
using System.Drawing;

namespace Valdezo.Glib.Styles
{
	public class SurfacePalette : ColorPalette
	{
		public SurfacePalette()
		{
		}

		protected override Color[] GetColor()
		{
			// Four named colours.
			Color[] list = {Color.Red, Color.Purple, Color.Yellow, Color.Green};
			return list;
		}
	}
}
