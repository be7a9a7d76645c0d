/*
 * Enumerates four image frame styles; blur comes first, so it is the default value.
 */
using System;
using System.Collections;
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Drawing2D;

namespace Valdezo.Elements.Frame
{
	public enum ImageFrameStyle { blur, shade, shade2, stainedglass }
}
