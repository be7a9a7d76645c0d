/*
 * Palette whose colors the caller supplies. Reading Palettes falls back lazily to four green
 * shades when none were given, and setting it raises UseCustomPalette.
 */
using System;
using System.Drawing;
using System.ComponentModel;

namespace Valdezo.Glib.Styles
{
	/// <summary>
	/// A PaletteColor that the user defines themselves
	/// </summary>
	public class CustomPalette: ColorPalette
	{
		public override event EventHandler UseCustomPalette;
		#region Constructors
		public CustomPalette()
		{
		}
		public CustomPalette(Color[] palettecolor)
		{
			this.paletteColor = palettecolor;
		}
		#endregion

		protected override Color[] GetColor()
		{
			Color[] list = {Color.Green, Color.YellowGreen, Color.DarkGreen, Color.LightGreen};
			return list;
		}

		[
			DesignerSerializationVisibility(DesignerSerializationVisibility.Content),
			Browsable(true)
		]
		public override Color[] Palettes
		{
			get 
			{ 
				// A null value set earlier is also replaced here, so the next read returns the
				// green defaults.
				if (paletteColor == null) paletteColor = GetColor();
				return paletteColor;
			}
			set 
			{
				paletteColor = value;	
				if (UseCustomPalette != null) UseCustomPalette(this,EventArgs.Empty);
			}
		}

		protected override bool ShouldSerializePalettes()
		{
			// Always true, so designer serialization writes the caller's colors as content.
			return true;
		}
	}
}
