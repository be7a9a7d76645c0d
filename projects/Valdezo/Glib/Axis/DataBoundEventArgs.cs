/*
 * Event data that describes a new data rectangle for an axis, with an optional scale type, label
 * type and restore flag, all read-only after construction. Constructors chain to the
 * rectangle-and-axis one, and any field that is not passed keeps its default.
 */
using System;
using System.Drawing;

namespace Valdezo.Glib.Axis
{
	/// <summary>
	/// Summary description for DataBoundEventArgs.
	/// </summary>
	public class DataBoundEventArgs : System.EventArgs
	{
		RectangleF newBound;
		AxisTypes	axisType;
		AxisScaleTypes	scaleType;
		bool		restore;
		AxisLabelTypes	labelType;
		
		public DataBoundEventArgs()
		{
		}
		public DataBoundEventArgs(RectangleF newDataBound,AxisTypes axisType)
		{
			this.newBound = newDataBound;
			this.axisType = axisType;
		}
		public DataBoundEventArgs(RectangleF newDataBound, AxisTypes axisType, AxisScaleTypes scaleType):this(newDataBound, axisType)
		{
			this.scaleType = scaleType;
		}
		/// <summary>
		/// This is the only constructor that sets LabelType and RestoreOriginal; with the others
		/// RestoreOriginal stays false.
		/// </summary>
		public DataBoundEventArgs(RectangleF newDataBound, AxisTypes axisType, AxisScaleTypes scaleType, AxisLabelTypes labelType, bool restore):this(newDataBound, axisType)
		{
			this.scaleType = scaleType;
			this.restore = restore;
			this.labelType = labelType;
		}
		public AxisLabelTypes LabelType {get{return labelType;}}
		public bool RestoreOriginal {get {return restore;}}
		public AxisScaleTypes ScaleType{get{return scaleType;} }
		public AxisTypes AxisType { get{return axisType;}}
		public RectangleF DataBound{get{return newBound;}}
	}
}
