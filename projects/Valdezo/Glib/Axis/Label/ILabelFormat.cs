/*
 * Declares one method that turns any input value into label text.
 */
using System;
using System.Collections;
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Drawing2D;

namespace Valdezo.Glib.Axis.Label
{
	public interface ILabelFormat
	{
		string Convert(object input);
	}
}
