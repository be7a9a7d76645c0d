/*
 * Event data that carries one ChartViews value, unset by default, read and written through
 * ChartView.
 */
using System;

namespace Valdezo.Glib.Styles
{
	public class ChartViewEventArgs : EventArgs
	{
		private ChartViews views;

		#region Constructors..
		public ChartViewEventArgs() : base() {}
		public ChartViewEventArgs(ChartViews view) : base() { views = view;}
		#endregion

		#region Property..
		public ChartViews ChartView { get => views; set => views = value; }
		#endregion
	}
}
