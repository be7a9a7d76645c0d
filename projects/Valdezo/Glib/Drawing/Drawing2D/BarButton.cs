// The piece of BarButton that holds its default constructor and the bound update.
using System;
using System.Collections;
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Drawing2D;

namespace Valdezo.Glib.Drawing.Drawing2D
{
	public partial class BarButton
	{
		/// <summary>An empty button; callers set its size, location and colour.</summary>
		public BarButton()
		{
			this.backColor = Color.DarkBlue;
		}

		/// <summary>Recomputes the button's bound from its location and size.</summary>
		public Rectangle GetButtonRectangle()
		{
			this.bound = new Rectangle(this.location, new Size(this.width, this.height));
			return this.bound;
		}
	}
}
