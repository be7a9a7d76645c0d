/*
 * Declares a delegate type for methods that take a sender and a DataPointLabelEventArgs.
 */
using System;
using System.Collections;
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Drawing2D;

namespace Valdezo.Charts
{
	public delegate void AutoDrawEventHandler(object sender, DataPointLabelEventArgs e);
}
