/*
 * Supplies 23 muted colours to the base palette. The base calls GetColor on the first read of
 * Palettes and keeps the result, and it ignores any assignment to Palettes because this class is
 * not CustomPalette.
 */
using System.Drawing;

namespace Valdezo.Glib.Styles
{
	public class DullPalette : ColorPalette
	{
		
		#region Constructors..
		public DullPalette():base()
		{
		}
		#endregion

		/// <summary>
		/// Builds a new array on every call; the base caching means this normally runs once per
		/// instance.
		/// </summary>
		protected override Color[] GetColor()
		{
			// Muted tones in steps of 51 per channel, with the grays last.
			Color[] list = {Color.FromArgb(204,204,51),Color.FromArgb(153,204,51),Color.FromArgb(153,153,51),Color.FromArgb(204,153,51),Color.FromArgb(204,102,51),
								   Color.FromArgb(153,51,51),Color.FromArgb(204,51,102),Color.FromArgb(153,51,153),Color.FromArgb(204,51,204),Color.FromArgb(102,51,204),
								   Color.FromArgb(51,51,153),Color.FromArgb(102,51,51),Color.FromArgb(102,204,51),Color.FromArgb(51,204,204),Color.FromArgb(51,204,51),
								   Color.FromArgb(153,102,153),Color.FromArgb(153,102,102),Color.FromArgb(153,153,153),Color.FromArgb(153,153,102),Color.FromArgb(102,153,102),
								   Color.FromArgb(102,153,153),Color.FromArgb(102,102,102),Color.FromArgb(102,102,153)};
			return list;
		}
	}
}
