// The piece of Gradient that holds its constructor.
using System;
using System.Collections;
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Drawing2D;

namespace Valdezo.Elements.Background
{
	public sealed partial class Gradient
	{
		/// <summary>A linear gradient; webmode selects the web fill.</summary>
		public Gradient(bool webmode)
		{
			this.webmode = webmode;
		}
	}
}
