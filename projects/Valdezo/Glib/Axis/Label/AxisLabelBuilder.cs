using System.Drawing;

namespace  Valdezo.Glib.Axis.Label
{
	/// <summary>
	/// Summary description for AxisLabelBuilder.
	/// </summary>
	#region AxisLabelBuilder Class

	/// <summary>
	/// AxisLabelBuilder class is  responsible for calculate the Axis Label positions and 
	/// its associate tick-marks positions.
	/// </summary>
	public abstract class AxisLabelBuilder
	{
		#region Constructors
		/// <summary>
		/// The arguments are ignored here; subclasses are expected to keep whatever they need for
		/// GetInstance.
		/// </summary>
		protected AxisLabelBuilder(ScaleInfo scaleInfo, AxisStyle style, RectangleF dataBound)
		{
		}
		#endregion

		#region Public Methods
		public abstract AxisLabels GetInstance();
		#endregion
	}
	#endregion
}
