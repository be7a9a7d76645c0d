/*
 * A contract for elements whose ElementStyle can be read and replaced.
 */
using System;
using System.Collections;
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Drawing2D;

namespace Valdezo.Glib.Drawing
{
	public interface IElement
	{
		Valdezo.Glib.Styles.ElementStyle Style { get; set; }
	}
}
