/*
 * Supplies a fixed list of thirty-one colors, named ones first and then explicit RGB values, for
 * the base palette to use.
 */
using System.Drawing;

namespace Valdezo.Glib.Styles
{
	public class DefaultPalette: ColorPalette
	{
		public DefaultPalette()
		{
		}

		protected override Color[] GetColor()
		{
			// A new array is built on each call, so a caller editing the returned array does not
			// change later results.
			Color[] list = { Color.ForestGreen, 
							  Color.Gold, 
							  Color.BlueViolet, 
							  Color.Tomato,
							  Color.FromArgb(240,245,52),
							  Color.PaleVioletRed,
							  Color.DarkTurquoise,
							  Color.SeaGreen,
							  Color.FromArgb(0,204,204),
							  Color.FromArgb(204,153,153),
							  Color.FromArgb(204,204,0),
							  Color.FromArgb(153,153,204),
							  Color.FromArgb(204,0,204),
							  Color.FromArgb(0,0,204),
							  Color.FromArgb(204,0,0),
							  Color.FromArgb(153,0,153),
							  Color.FromArgb(0,204,0),
							  Color.FromArgb(0,0,153),
							  Color.FromArgb(204,204,204),
							  Color.FromArgb(0,102,102),
							  Color.FromArgb(102,102,0),
							  Color.FromArgb(102,0,102),
							  Color.FromArgb(0,0,102),
							  Color.FromArgb(102,0,0),
							  Color.FromArgb(0,102,0),
							  Color.FromArgb(0,255,0),
							  Color.FromArgb(255,0,0),
							  Color.FromArgb(0,0,255),
							  Color.FromArgb(255,0,255),
							  Color.FromArgb(0,255,255),
							  Color.FromArgb(255,255,0)};
			return list;
		}

		protected override bool ShouldSerializePalettes()
		{
			// Returning false keeps designer serialization from writing Palettes, since GetColor
			// rebuilds the same colors each time.
			return false;
		}
	}
}
