/*
 * Gives the base palette ten green shades. The base reads them once on first access to Palettes,
 * and assignments to Palettes are ignored.
 */
using System.Drawing;

namespace Valdezo.Glib.Styles
{
	public class ForestPalette : ColorPalette
	{
		public ForestPalette():base()
		{
		}

		protected override Color[] GetColor()
		{
			// Greens only, running roughly from light to dark.
			Color[] list = {Color.FromArgb(193,255,193),Color.FromArgb(84,255,159),Color.FromArgb(144,238,144),Color.FromArgb(67,205,128),Color.FromArgb(0,238,118),
								   Color.FromArgb(0,238,0), Color.FromArgb(192,255,62),Color.FromArgb(0,139,69),Color.FromArgb(0,139,0),Color.FromArgb(105,139,34)};
			return list;
		}
	}
}
