/*
 * Builds the numeric tick labels for one chart axis from a scale's start, stop and step, and
 * defines the item type that turns each label value into text as a double. A constructor fills a
 * ValueLabels list once, and GetInstance then returns that same list. On the X axis labels move
 * along X at dataBound.Top; on any other axis they move along Y at dataBound.Left.
 */
using System.Drawing;
using Valdezo.Utils.Debug;
using AxisType = Valdezo.Glib.Axis.AxisTypes;


namespace Valdezo.Glib.Axis.Label
{
	public class NumbericLabelBuilder : AxisLabelBuilder
	{
		/// <summary>
		/// Set only by a constructor; it stays null when the xScale constructor gets a Start that
		/// is not below Stop, and GetInstance then returns null.
		/// </summary>
		private AxisLabels axisLabel=null;

		public NumbericLabelBuilder(ScaleInfo scaleInfo, AxisStyle style,RectangleF dataBound)
			:base(scaleInfo, style, dataBound)
		{
			MDebug.Log(" (NumbericLabelBuilder) no xUnitScale Constructor "+scaleInfo.ToString());
			axisLabel=new ValueLabels();

			double start=(double)scaleInfo.Start;
			double stop=(double)scaleInfo.Stop;
			double increase=(double)scaleInfo.Scale;
			double value;

			PointF pos;
            // In this branch a label's position along the axis equals its value: for start -2,
            // stop 3 and step 1 the loops add 0, 1, 2, 3 at 0 to 3, then -1 and -2 at -1 and -2,
            // so zero is labelled only once.
            if (start < 0 && stop > 0)	//for value, when start value is -
			{
				MDebug.Log(" (NumbericLabelBuilder) Two Side");
				if(style.AxisType==AxisType.X)
					pos=new PointF(0,dataBound.Top);
				else
					pos=new PointF(dataBound.Left,0);
				
				for(value=0;value<=stop;value+=increase)	//positive side
				{
					axisLabel.Add(new NumberItem(pos, value));
					if(style.AxisType==AxisType.X)
						pos.X+=(float)increase;
					else
						pos.Y+=(float)increase;
				}
				if(style.AxisType==AxisType.X)
					pos=new PointF(-(float)increase,dataBound.Top);
				else
					pos=new PointF(dataBound.Left,-(float)increase);

				for(value=-increase;value>=start;value-=increase)	//negative side
				{
					axisLabel.Add(new NumberItem(pos, value));
					if(style.AxisType==AxisType.X)
						pos.X-=(float)increase;
					else
						pos.Y-=(float)increase;
				}
			}
			else if (stop > 0)		//when start >0 && stop>0)
			{
				// Reached when start is zero or above; labels begin at start itself, and each
				// position again equals its value.
				MDebug.Log(" (NumbericLabelBuilder) Positive one side");
				if(style.AxisType==AxisType.X)
					pos=new PointF((float)start,dataBound.Top);
				else
					pos=new PointF(dataBound.Left, (float)start);

				for(value=start; value<=stop; value+=increase)
				{
					axisLabel.Add(new NumberItem(pos, value));
					if(style.AxisType==AxisType.X)
						pos.X+=(float)increase;
					else
						pos.Y+=(float)increase;
				}
			}
			else						//when start<0 && stop<0)
			{
				// Labels run from -increase down to start, so a range lying
				// fully below zero is labelled from the top end next to zero.
				MDebug.Log(" (NumbericLabelBuilder) Negative one side");
				if(style.AxisType==AxisType.X)
					pos=new PointF(-(float)increase,dataBound.Top);
				else
					pos=new PointF(dataBound.Left,-(float)increase);

				for(value=-increase;value>=start;value-=increase)
				{
					axisLabel.Add(new NumberItem(pos, value));
					if(style.AxisType==AxisType.X)
						pos.X-=(float)increase;
					else
						pos.Y-=(float)increase;
				}
			}
		}

		/// <summary>
		/// Here positions begin at the bound's corner and move by the step divided by xScale, so
		/// start 0, stop 10, step 5 and xScale 2.5 put 0, 5 and 10 at offsets 0, 2 and 4.
		/// </summary>
		public NumbericLabelBuilder(ScaleInfo scaleInfo, AxisStyle style, RectangleF dataBound,double xScale)
			: base(scaleInfo, style, dataBound)
		{
			MDebug.Log(" (NumbericLabelBuilder) "+xScale.ToString()+" XUnitScale "+xScale.ToString());

			// A zero xScale would divide by zero in the position step, so it is treated as 1.
			if (xScale == 0) xScale = 1;
			if (scaleInfo.Start < scaleInfo.Stop)
			{
				axisLabel = new ValueLabels();

				double start = (double)scaleInfo.Start;
				double stop = (double)scaleInfo.Stop;
				double increase = (double)scaleInfo.Scale;
				double value;

				PointF pos = new PointF(dataBound.Left, dataBound.Top);

				for (value = start; value <= stop; value += increase)
				{
					axisLabel.Add(new NumberItem(pos, value));
					if (style.AxisType == AxisType.X)
						pos.X += (float)(increase / xScale);
					else
						pos.Y += (float)(increase / xScale);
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

	public class NumberItem : TickMarkItem
	{
		public NumberItem(PointF location, object value):base(location, value)
		{
		}

		/// <summary>
		/// The format argument is ignored and values always print with two decimals, for example 3
		/// as 3.00, using the current culture's decimal separator.
		/// </summary>
		protected override string ToString(AxisLabelFormat format)
		{
			return ((double)Value).ToString("F2");
		}

		/// <summary>
		/// Value must hold a double, which is what both constructors store.
		/// </summary>
		public override string ToString(Valdezo.Glib.Axis.Label.LabelFormat labelFormat)
		{
			return labelFormat.DoubleConvert((double)Value);
		}
	}
}
