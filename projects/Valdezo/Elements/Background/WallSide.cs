/*
 * Enumerates the six box sides for Wall.GetSideRectangle, where Bottom falls to the default case.
 */
using System;
using System.Collections;
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Drawing2D;

namespace Valdezo.Elements.Background
{
	public enum WallSide { Back, Bottom, Front, Left, Right, Top }
}
