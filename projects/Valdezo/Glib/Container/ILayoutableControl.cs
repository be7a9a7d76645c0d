/*
 * Declares a control's position and size as four readable, writable float properties.
 */
using System;
using System.Collections;
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Drawing2D;

namespace Valdezo.Glib.Container
{
	public interface ILayoutableControl
	{
		float InternalX { get; set; }
		float InternalY { get; set; }
		float InternalWidth { get; set; }
		float InternalHeight { get; set; }
	}
}
