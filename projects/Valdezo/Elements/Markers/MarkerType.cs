/*
 * Enumerates the marker shapes; MarkerProperties defaults to Star and MarkerFactory falls back to
 * Asterisk.
 */
using System;
using System.Collections;
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Drawing2D;

namespace Valdezo.Elements.Markers
{
	public enum MarkerType { Asterisk, Circle, Star }
}
