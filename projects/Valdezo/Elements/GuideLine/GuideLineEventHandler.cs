/*
 * Delegate for guide line events, passing the sender and a GuideLineEventArgs.
 */
using System;
using System.Collections;
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Drawing2D;

namespace Valdezo.Elements.GuideLine
{
	public delegate void GuideLineEventHandler(object sender, GuideLineEventArgs e);
}
