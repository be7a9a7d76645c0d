/*
 * Builds category tick labels from a string array and defines the item type that turns them into
 * text, with date formats read as DateTime. The builder maps each integer step of the scale to an
 * array entry and adds disabled number labels for steps outside the array. GetInstance returns the
 * list, or null when Start is not below Stop.
 */
using System;
using System.Text;
using System.Drawing;
using AxisType = Valdezo.Glib.Axis.AxisTypes;

namespace Valdezo.Glib.Axis.Label
{
	public class StringItem : TickMarkItem
	{
		public StringItem(PointF location, object value) : base(location, value) { }

		/// <summary>
		/// Each date-based format requires Value to be a DateTime and uses its default text; every
		/// other format uses Value's own text.
		/// </summary>
		protected override string ToString(AxisLabelFormat format)
		{
			switch (format)
			{
				case AxisLabelFormat.LongDate:
				case AxisLabelFormat.LongDateLongTime:
				case AxisLabelFormat.LongDateShortTime:
				case AxisLabelFormat.LongTime:
				case AxisLabelFormat.MonthDay:
					return ((DateTime)Value).ToString();
				default:
					break;
			}

			return Value.ToString();
		}

		public override string ToString(Valdezo.Glib.Axis.Label.LabelFormat labelFormat)
		{
			// Both General and the enum's default value skip Convert.
			if (labelFormat.Format == Valdezo.Glib.Axis.Label.FormatType.General
				|| labelFormat.Format == default(Valdezo.Glib.Axis.Label.FormatType))
				return Value.ToString();
			
			return labelFormat.Convert(Value);
		}
	}

	public class StringLabelBuilder : AxisLabelBuilder
	{	
		private AxisLabels axisLabel=null;

		public StringLabelBuilder(ScaleInfo scaleInfo, AxisStyle style,
			string[] stringItems, RectangleF dataBound, bool fitBorder)
			:base(scaleInfo, style, dataBound)
		{
			Valdezo.Utils.Debug.MDebug.Log(" (StringLabelBuilder) Constructor " + scaleInfo.ToString()+" DataBound : "+dataBound.ToString());
			if (scaleInfo.Start < scaleInfo.Stop)
			{
				axisLabel = new StringLabels();

				int start = (int)scaleInfo.Start, stop = (int)scaleInfo.Stop;
				float increase = (float)scaleInfo.Scale;
				int value;

				PointF pos = new PointF(dataBound.Left, dataBound.Top);
				// With items a, b, c and steps 0 to 3, fitBorder gives a, b, c and then nothing at
				// 3; without fitBorder there is nothing at 0 and then a, b, c. A skipped step
				// still moves the position.
				for (value = start; value <= stop; )
				{
					if (value >= 0 && value <= stringItems.Length)
					{
						if (fitBorder && value < stringItems.Length)
							axisLabel.Add(new StringItem(pos, stringItems[value]));
						else if (!fitBorder && value >= 1)	//not fit border, start from 1
							axisLabel.Add(new StringItem(pos, stringItems[value - 1]));
					}
					else
					{
						// Add returns the new index, which is used to disable this out-of-range
						// placeholder.
						int k = axisLabel.Add(new StringItem(pos, value.ToString()));
						axisLabel[k].Enable = false;
					}

					// AutoIncrease moves the index by one while the position still moves by the
					// full scale step.
					if (scaleInfo.AutoIncrease)
						value += 1;
					else
						value += (int)increase;
					if (style.AxisType == AxisType.X)
						pos.X += increase;
					else
						pos.Y += increase;
				}
			}
		}
		#region IAxisLabel Members


		public override AxisLabels GetInstance()
		{
			return axisLabel;
		}
		#endregion
	}
}
