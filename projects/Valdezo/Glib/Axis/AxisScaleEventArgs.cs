/*
 * Event data carrying one axis scale type, set at construction; the parameterless constructor
 * leaves it at the enum's default value.
 */
using System;

namespace Valdezo.Glib.Axis
{
	/// <summary>
	/// Summary description for AxisScaleEventArgs.
	/// </summary>
	public class AxisScaleEventArgs : System.EventArgs
	{
		private AxisScaleTypes	scaleType;
		public AxisScaleEventArgs()
		{
		}
		public AxisScaleEventArgs(AxisScaleTypes scaleType)
		{
			this.scaleType = scaleType;
		}
		public AxisScaleTypes ScaleType
		{
			get {return scaleType;}
		}
	}

}
