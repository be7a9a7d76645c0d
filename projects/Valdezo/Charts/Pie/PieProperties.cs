// The pie chart's properties: the doughnut's, plus the pie's own explode, angle and light settings.
using System;
using System.Collections;
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Drawing2D;
using Valdezo.Charts.Doughnut;

namespace Valdezo.Charts.Pie
{
	public class PieProperties : DoughnutProperties
	{
		private bool explodeAll;
		/// <summary>
		/// Starts at a full circle; the setter keeps it within (0, 360].
		/// </summary>
		private float maximumAngle = 360f;
		/// <summary>
		/// Defaults to zero; the setter refuses negatives.
		/// </summary>
		private int percentExploded;
		private LightEffect lightEffect = LightEffect.None;

		[DefaultValue(false), Description("Moves every slice out from the centre.")]
		public virtual bool ExplodeAll
		{
			get { return explodeAll; }
			// Raises PropertiesChanged only on a real change, so assigning the current value does
			// nothing.
			set { if (explodeAll != value) { explodeAll = value; OnPropertiesChanged(EventArgs.Empty); } }
		}

		[DefaultValue(360f), Description("The angle that the whole pie spans.")]
		public virtual float MaximumAngle
		{
			get { return maximumAngle; }
			// An out-of-range value such as 0 or 400 is dropped silently: the old angle stays and
			// no event fires.
			set { if (maximumAngle != value && value > 0 && value <= 360) { maximumAngle = value; OnPropertiesChanged(EventArgs.Empty); } }
		}

		[DefaultValue(0), Description("How far, in percent of the radius, the exploded slice moves out.")]
		public virtual int PercentExploded
		{
			get { return percentExploded; }
			// Any value from 0 up is kept, with no upper limit; -5 is ignored.
			set { if (percentExploded != value && value >= 0) { percentExploded = value; OnPropertiesChanged(EventArgs.Empty); } }
		}

		[DefaultValue(LightEffect.None), Description("The shading laid over each slice.")]
		public virtual LightEffect LightEffect
		{
			get { return lightEffect; }
			set { if (lightEffect != value) { lightEffect = value; OnPropertiesChanged(EventArgs.Empty); } }
		}

		public override void Reset()
		{
			base.Reset();
			// Assigns the fields directly, bypassing the setters, so these four resets raise no
			// change event here.
			explodeAll = false;
			maximumAngle = 360f;
			percentExploded = 0;
			lightEffect = LightEffect.None;
		}
	}
}
