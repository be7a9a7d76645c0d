/*
 * Eight palette choices, the last of them being Custom.
 */
using System;
using System.Collections;
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Drawing2D;

namespace Valdezo.Glib.Styles
{
	public enum Palette { Default, MultiColor, Dull, Forest, Ocean, Pastel, Surface, Custom }
}
