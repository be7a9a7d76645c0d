/*
 * Turns a data point's column and row labels, their indices and its value into tool tip text.
 */
using System;
using System.Collections;
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Drawing2D;

namespace Valdezo.Elements.ToolTip
{
	public interface IToolTipFormat
	{
		string Convert(string columnLabel, string rowLabel, int columnNumber, int rowNumber, double value);
	}
}
