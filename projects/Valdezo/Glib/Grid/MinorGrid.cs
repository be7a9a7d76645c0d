/*
 * Grid for minor lines. It adds a step scale, 50 by default with ScaleType Percent, and a
 * GridScaleChanged event for changes to either setting. It starts hidden and light gray; Color and
 * Visible are overridden only to declare those defaults and pass values through to Grid.
 */
using System;
using System.Drawing;
using System.ComponentModel;

namespace Valdezo.Glib.Grid
{
	/// <summary>
	/// Summary description for MinorGrid.
	/// </summary>
	#region MinorGrid Class
	public sealed class MinorGrid : Grid
	{
		#region Data Members

		private decimal			stepScale;
		private GridScaleType	scaleType;
		#endregion
		#region Events

		// Declare the Events
		[Category("Behavior"),
		Description("Occurs when the scale of grid has changed.")]
			public event EventHandler GridScaleChanged;

		#endregion
		
		#region Contructors
		public MinorGrid()
		{
			stepScale = 50;
			scaleType = GridScaleType.Percent;
			// These run after Grid's constructor has set dark gray and visible. No handler can be
			// attached yet, so the base events they raise reach nobody.
			Color = System.Drawing.Color.LightGray;
			Visible = false;
		}
		#endregion
		#region Accessors
		[NotifyParentProperty(true),
		DefaultValue(GridScaleType.Percent),
		Description("The Scaletype of the minor grid.")]
		public GridScaleType ScaleType
		{
			get{return scaleType;}
			set 
			{
				if (scaleType != value)
				{
					scaleType = value;
					// Scale changes raise GridScaleChanged, not the base StyleChanged.
					OnScaleChanged(EventArgs.Empty);
				}
			}
		}

		[Description("A value of the step scale for this grid."),
		DefaultValue(typeof(decimal), "50"), 
		NotifyParentProperty(true)]
		public decimal StepScale
		{
			get {return stepScale;}
			set 
			{
				// Zero and negative steps are ignored without an event, so the step stays above
				// zero.
				if ((stepScale != value) && (value > 0))
				{
					stepScale = value;
					OnScaleChanged(EventArgs.Empty);
				}
			}
		}

		[DefaultValue(typeof(Color), "LightGray"),
		NotifyParentProperty(true),
		Description("The color of the Grid.")]
		public override Color Color
		{
			get { return base.Color;}
			set { base.Color = value;}
		}

		[Description("A value indicating whether the grid is displayed."),
		DefaultValue(false), 
		RefreshProperties(RefreshProperties.Repaint), 
		NotifyParentProperty(true)]
		public override bool Visible
		{
			get{return base.Visible;}
			set {base.Visible = value;}
		}
		#endregion

		#region Protected Methods

		private void OnScaleChanged(EventArgs e)
		{
			// Event will be null if there are no Subscribers
			if (GridScaleChanged != null)
			{
				GridScaleChanged(this, e);	// Raise the event
			}
		}
		#endregion
	}
	#endregion
}
