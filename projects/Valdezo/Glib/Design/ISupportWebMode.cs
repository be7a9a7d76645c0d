/*
 * Declares a WebMode flag the background converter reads to hide fills.
 */
using System;
using System.Collections;
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Drawing2D;

namespace Valdezo.Glib.Design
{
	public interface ISupportWebMode
	{
		bool WebMode { get; set; }
	}
}
