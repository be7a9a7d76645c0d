/*
 * Maps a MarkerType to a new marker object on each call; Circle and Star get their own classes,
 * and every other value, Asterisk included, gets Asterisk.
 */
using System;
using System.Collections;
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Drawing2D;

namespace Valdezo.Elements.Markers
{
	public class MarkerFactory
	{
		/// <summary>The marker that draws the given type.</summary>
		public static Marker MakeMarker(MarkerType type)
		{
			switch (type)
			{
				case MarkerType.Circle: return new Circle();
				case MarkerType.Star: return new Star();
				default: return new Asterisk();
			}
		}
	}
}
