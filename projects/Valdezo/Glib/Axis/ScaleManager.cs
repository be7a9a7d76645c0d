/*
 * Works out an axis's value range and tick step. PrepareScale and CalculateScale pick a path by
 * scale type and label type. They pass max and min by ref to helpers that may widen or round them,
 * then wrap the adjusted range and the step in a ScaleInfo. The log helper rounds the range out to
 * whole powers of the base. The auto helper pads and rounds the range and aims for about ten
 * steps. DetectedVerticalOverlap compares label size with the on-screen gap between ticks to
 * choose an auto-label mode.
 */
using System;
using System.Drawing;
using Valdezo.Glib.Axis.Label;

namespace Valdezo.Glib.Axis 
{
	public partial class ScaleManager 
	{
		private bool autoIncrease;
		private bool autoScale;
		/// <summary>
		/// The number of steps an auto scale aims for. The range is divided by this, then by twice
		/// and three times this while the step stays below 1.
		/// </summary>
		private float percentScaleSeed = 10;

		public ScaleManager(AxisLabelTypes labelType, AxisScaleTypes scaleType, double max, double min, double stepScale) 
		{
		}
		public ScaleManager() 
		{}
		
		public bool AutoIncrease 
		{
			get { return autoIncrease; }
			set 
			{
				if(autoIncrease != value)
					autoIncrease = value;
			}
		}

		public bool AutoScale 
		{
			get { return autoScale; }
			set 
			{
				if(autoScale != value)
					autoScale = value;
			}
		}
		

 		/// <summary>
 		/// Unit scales and default or date labels get the auto step. Log scales keep step 1 and
 		/// round the range out to powers of the base. Any other scale type turns the auto step into
 		/// a percentage of the adjusted range.
 		/// </summary>
 		public ScaleInfo PrepareScale(AxisLabelTypes labelType, AxisScaleTypes scaleType, int logbase, double max, double min, bool fitBorder) 
		{
			double calcutedScale = 1;
			
			if (scaleType == AxisScaleTypes.Unit || labelType == AxisLabelTypes._Default_ || labelType == AxisLabelTypes.DateTimeLabel)
				calcutedScale = CalculateAutoScale(labelType, fitBorder, ref max, ref min);
			else if (scaleType == AxisScaleTypes.Log) 
			{
				CalculateLogScale(ref max, ref min, logbase);
			}
			else 
			{
				calcutedScale = CalculateAutoScale(labelType, fitBorder, ref max, ref min);
				// For example, a range of 0..110 with an auto step of 11 gives floor(11*100/110) =
				// 10.
				calcutedScale = Math.Floor(calcutedScale * 100 / (max - min));
			}
			return new ScaleInfo(scaleType, min, max, calcutedScale);
		}

		public ScaleInfo CalculateScale(AxisLabelTypes labelType, AxisScaleTypes scaleType, double max, double min, double stepScale, int logbase, bool fitBorder) 
		{
			switch (scaleType) 
			{
				case AxisScaleTypes.Percent:
				case AxisScaleTypes.Auto:
				case AxisScaleTypes.Log:
					break;
				default:
					// Fixed-step types need the step to fit in the range: a range of 5 with a step
					// of 10 throws.
					if ((max - min) < stepScale)
						throw new ArgumentException("Can't calculate scale for axis tickmark because the step scale value is gather than value length.");
					break;
			}
			
			double calcutedScale = 0;

			
			if (scaleType == AxisScaleTypes.Auto)
				calcutedScale = CalculateAutoScale(labelType, fitBorder, ref max, ref min);
			else if (scaleType == AxisScaleTypes.Unit)
				calcutedScale = this.CalculateUnitScale(labelType, stepScale);
			else if (scaleType == AxisScaleTypes.Percent) 
				calcutedScale = CalculatePercentScale(labelType, max, min, stepScale);
			else if (scaleType == AxisScaleTypes.Log) 
			{
				calcutedScale = 1; 

				CalculateLogScale(ref max, ref min, logbase);
			}
			return new ScaleInfo(scaleType, min, max, calcutedScale);
		}
				
		protected void CalculateLogScale(ref double max, ref double min, int logbase) 
		{
			if (logbase <= 0)
				throw new ArgumentException(" Logbase value much be gather than zero.");
			
			// Zero and below have no logarithm: the range starts at base^-2, as MakeLogDataRange has it.
			if (min <= 0)
				min = Math.Pow(logbase, -2);
				
			if (logbase <= 0)
				throw new Exception(" Can't Calculate Scale (Logbase negative)");


			// Max rounds up and min rounds down; with base 10, 450 becomes 1000 and 0.03 becomes
			// 0.01.
			max = LogFloor(logbase, max, true);
			min = LogFloor(logbase, min, false);
		}
		
		protected virtual double CalculatePercentScale(AxisLabelTypes labelType, double max, double min, double stepScale) 
		{
			if (stepScale > 100)
				throw new ArgumentException("The percent step scale much be less than or equal 100.");
			else if (stepScale <= 0)
				throw new ArgumentException("The step scale cannot be equal or less than zero.");
			else if (labelType == AxisLabelTypes.DateTimeLabel || labelType == AxisLabelTypes._Default_) 
			{
				// Date and default labels need whole steps: a range of 25 at 10% gives floor(2.5)
				// = 2, and any result below 1 becomes 1.
				double v = Math.Floor((max - min) * stepScale * .01);
				if (v <= 0)
					return 1;
				else
					return v;
			} 
			else 
			{
				// Other labels keep the fraction: a range of 25 at 10% gives 2.5.
				return ((max - min) * stepScale * .01);
			}
		}
 		
		protected double CalculateUnitScale(AxisLabelTypes labelType, double stepScale) 
		{
			if (stepScale <= 0)
				throw new ArgumentException("The step scale cannot be equal or less than zero.");
			else if (labelType == AxisLabelTypes.DateTimeLabel || labelType == AxisLabelTypes._Default_) 
			{
				// Date and default labels truncate to whole units, so 2.7 becomes 2. A step of 0.5
				// truncates to 0 and so is returned unchanged.
				int v = (int)stepScale;
				
				if(v <= 0)
					return stepScale;
				else
					return v;
			} 
			else 
			{
				return stepScale;
			}
		}
 
 		protected double CalculateAutoScale(AxisLabelTypes labelType, bool fitBorder, ref double max, ref double min) 
		{
			double range = (max - min);
			double calcutedScale;
			
			if (labelType == AxisLabelTypes.DateTimeLabel) 
			{
				// For example, a range of 45 gives floor(4.5) = 4. Without fitBorder, max also
				// grows by 2.
				calcutedScale = Math.Floor(range / percentScaleSeed);	
				if (!fitBorder)
					max = max + 2;
			} 
			else if (labelType == AxisLabelTypes._Default_) 
			{
				calcutedScale = Math.Floor(range / percentScaleSeed);	
				if (!fitBorder)
					max = max + 2;

			} 
			else 
			{
				if (!fitBorder) 
				{
					// Both branches lower min: a positive min moves 10% toward zero, and a
					// negative one moves 10% away from it.
					if (min != 0) 
					{
						if (min > 0)
							min = min * .9f;
						else
							min = min * 1.1f;
					}
					// An index axis without fitBorder shifts each index up by one (Axis.MapValue), so it
					// needs a whole unit past the last index too: categories 0..3 sit at 1..4 on 0..5.
					max = labelType == AxisLabelTypes.NumericLabel ? max + 2 : max * 1.1f;

				}
				
				// Whole-number bounds keep the ticks on integers once the step is floored.
				max = Math.Ceiling(max);
				min = Math.Floor(min);
				
				range = max - min;
				// Range 45 gives 4.5, floored to 4. Range 8 gives 0.8, then 0.4, then about 0.27,
				// so the step falls back to 1.
				calcutedScale = range / percentScaleSeed;
				
				if (calcutedScale < 1)
					calcutedScale = range / (percentScaleSeed * 2);
				
				if (calcutedScale < 1)
					calcutedScale = range / (percentScaleSeed * 3);
					
				if (calcutedScale < 1)
					calcutedScale = 1;
					
				
				calcutedScale = Math.Floor(calcutedScale);
			}
			

			// Date and default ranges under ten floor to 0, and a range of zero or less gives 0 or
			// a negative step, so these all fall back to 1.
			if (calcutedScale > 0)
				return calcutedScale;
			else
				return 1;
		}
		
		/// <summary>
		/// Returns the exponent of logvalue in the given base, rounded up or down; base 2 and value
		/// 5 give 3 up and 2 down.
		/// </summary>
		public static int Log2Power(double logbase, double logvalue, bool upcase) 
		{
			if (upcase) 
				return (int)Math.Ceiling(Math.Log(logvalue, logbase));
			else 
				return (int)Math.Floor(Math.Log(logvalue, logbase));
			
		}

		/// <summary>
		/// upcase true gives the power of the base at or above the value, and false gives the one
		/// at or below it.
		/// </summary>
		public static double LogFloor(double logbase, double logvalue, bool upcase) 
		{
			int power;

			power = ScaleManager.Log2Power(logbase, logvalue, upcase);


			return Math.Pow(logbase, power); 
		}
 
		/// <summary>
		/// Non-vertical text compares the average label height with the screen distance between
		/// neighbouring labels, or between every second label when staggered. Text at 90 or 270
		/// degrees uses the first label's width instead. A mode is returned only when AutoLabel
		/// enables it; otherwise the result is NotOverlapped.
		/// </summary>
		internal static AutoLabelTypes DetectedVerticalOverlap(Valdezo.Glib.Drawing.Plot plot, Graphics g, AxisLabels label, LabelFormat labelFormat, AxisLabelStyle labelStyle) 
		{
			float fontHeight = 0f;
			float tickness = 0f;
			bool overlapped = false;
			float angle = labelStyle.LabelAngle;
			bool staggered = labelStyle.Staggered;
			Font font = labelStyle.LabelFont;

			if (label.Count == 1 || label.Count == 0)
				return AutoLabelTypes.NotOverlapped;
			
			if (angle != 90 && angle != 270) 
			{
				for (int i = 0; i < label.Count; i++) 
					fontHeight += g.MeasureString(label[i].ToString(labelFormat), font).Height;
				fontHeight /= label.Count;
			
				if (staggered) 
				{
					// With exactly two staggered labels the gap stays 0, so any label with height
					// counts as overlapping.
					if (label.Count > 2)
						tickness = Math.Abs(plot.World2Screen(label[2].Location).Y - plot.World2Screen(label[0].Location).Y);
				} 
				else 
				{
					tickness = Math.Abs(plot.World2Screen(label[1].Location).Y - plot.World2Screen(label[0].Location).Y);
				}

				if (fontHeight > tickness) 
				{
					overlapped = true;
					
					if (labelStyle.AutoLabel.Staggered)
						return AutoLabelTypes.Staggered;
				}
				return AutoLabelTypes.NotOverlapped;	
			} 
			else 
			{

				if (label.Count > 1)
					fontHeight = g.MeasureString(label[0].ToString(labelFormat), font).Width;
			
				if (staggered) 
				{
					if (label.Count > 2)
						tickness = Math.Abs(plot.World2Screen(label[2].Location).Y - plot.World2Screen(label[0].Location).Y);
				} 
				else 
				{
					tickness = Math.Abs(plot.World2Screen(label[1].Location).Y - plot.World2Screen(label[0].Location).Y);
				}

				if (fontHeight > tickness) 
				{
					overlapped = true;
					if (labelStyle.AutoLabel.Truncated)
						return AutoLabelTypes.Truncated;
				}
				return AutoLabelTypes.NotOverlapped;	
			}
			
		}
	}
}
