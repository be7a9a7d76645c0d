/*
 * Supplies sixteen colours to the base palette, which caches them on the first read of Palettes.
 * Because this is not CustomPalette, any later assignment to Palettes leaves these colours in
 * place.
 */
using System.Drawing;
using Valdezo.Utils.Serialization;

namespace Valdezo.Glib.Styles
{
	public class MultiColorPalette : ColorPalette
	{
		public MultiColorPalette()
		{
		}
		
		/// <summary>
		/// Returns a new array on each call, and the base caches it.
		/// </summary>
		protected override Color[] GetColor()
		{
			// Saturated colours first, followed by pale tints of them.
			Color[] list = {Color.FromArgb(255,0,255),Color.FromArgb(255,255,0),Color.FromArgb(0,255,255),
								   Color.FromArgb(255,0,51),Color.FromArgb(255,255,153),Color.FromArgb(255,102,0),
								   Color.FromArgb(0,204,255),Color.FromArgb(204,0,255),Color.FromArgb(204,255,51),
								   Color.FromArgb(0,102,255),Color.FromArgb(51,255,51),Color.FromArgb(255,204,255),
								   Color.FromArgb(255,204,204),Color.FromArgb(204,204,255),
								   Color.FromArgb(255,255,204),Color.FromArgb(204,255,204)};
			return list;
		}
	}
}
