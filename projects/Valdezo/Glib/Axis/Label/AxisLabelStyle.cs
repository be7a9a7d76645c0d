using System;
using System.Drawing;
using System.Drawing.Design;
using System.ComponentModel;

using Valdezo.Glib.Design.UIEditors;
using Valdezo.Glib.Styles;

namespace Valdezo.Glib.Axis.Label
{
	/// <summary>
	/// AxisLabelStyle class define the Style of the axis Label, it is created to allow the
	/// users to be able to change the style of the axis label from a simple type of label.
	/// </summary>
	#region AxisLabelStyle Class

	[DefaultProperty("LabelAngle")]
	[
	TypeConverter(typeof(ExpandableObjectConverter))
	]
	public class AxisLabelStyle
	{
		#region Events
		// Declare the Events
		[Browsable(false)]
		public event EventHandler ValueChanged;
		#endregion

		#region Data members
		
		/// <summary>
		/// Changes made inside autoLabel bubble up through this style's ValueChanged, by way of the
		/// handler attached in the constructor.
		/// </summary>
		private AutoLabel autoLabel;
		private int		angle;
		private bool	staggered;
		private Color	color;
		private Font	font;
		private bool	flipText;
		private bool	visible;
		
		#endregion

		#region Constructors
		public  AxisLabelStyle()
		{
			autoLabel = new AutoLabel();
			color = Color.Black;
			font =  new Font("Tahoma", 8.0F);
			staggered  = false;
			angle = 0;
			flipText  = false;
			visible = true;
			autoLabel.ValueChanged +=new EventHandler(AxisLabelStyle_AutoLabelValueChanged);
		}

		#endregion
		
		#region Accessors
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
		public AutoLabel AutoLabel
		{
			get{return autoLabel;}
			set
			{
				// The handler is moved from the replaced AutoLabel to the new one, so later
				// edits to the new instance raise ValueChanged.
				if (autoLabel != null)
					autoLabel.ValueChanged -= new EventHandler(AxisLabelStyle_AutoLabelValueChanged);
				autoLabel = value;
				if (autoLabel != null)
					autoLabel.ValueChanged += new EventHandler(AxisLabelStyle_AutoLabelValueChanged);
				OnValueChanged();
			}
		}

		[Description("Flipped the text display."),
		DefaultValue(false),
		NotifyParentProperty(true)]
		public bool FlippedText
		{
			get {return flipText;}
			set {
				if (flipText != value)
				{
					flipText = value;
					OnValueChanged();
				}
			}
		}
		[Description("Two level text display.")]
		
		[DefaultValue(false),
		NotifyParentProperty(true)]
		public bool Staggered
		{
			get {return staggered;}
			set {
				if (staggered != value)
				{
					staggered = value;
					OnValueChanged();
				}
			}
		}

		[NotifyParentProperty(true),
		Editor(typeof(RadiusScrollUIEditor), typeof(System.Drawing.Design.UITypeEditor)),
		Description("The angle of the label rotation."),
		DefaultValue(0)]
		public int LabelAngle
		{
			get {return angle;}
			set {
				if (angle != value)
				{
					angle = value;
					OnValueChanged();
				}
			}

		}

		[DefaultValue(typeof(Color), "Black"),
		Description("The color of the label."),
		NotifyParentProperty(true)]
		public Color LabelColor
		{
			get {return color;}
			set
			{
				if (color != value)
				{
					color = value;
					OnValueChanged();
				}
			}
		}

		[NotifyParentProperty(true),
		DefaultValue(typeof(Font), "Tahoma, 8"),
		Description("The font style of the axis label.")]
		public Font LabelFont
		{
			get {return font;}
			set
			{
				// Fonts are compared by reference, so assigning an equal new Font still raises
				// ValueChanged.
				if (font != value)
				{
					font =  value;
					OnValueChanged();
				}
			}
		}

		[DefaultValue(true), 
		NotifyParentProperty(true), 
		RefreshProperties(RefreshProperties.Repaint), 
		Description("A value indicating whether the axis label is displayed or hidden.")
		]
			public bool Visible
		{
			get { return visible;}
			set { 
				if (visible != value)
				{
					visible = value;
					OnValueChanged();
				}
			}
		}

		#endregion

		#region Private Methods

		private void AxisLabelStyle_AutoLabelValueChanged(object sender, EventArgs e)
		{
			// The field is set to whichever AutoLabel raised the event, which is always the
			// current instance because a replaced one has the handler detached.
			autoLabel = (AutoLabel)sender;
			OnValueChanged();
		}

		protected virtual void OnValueChanged()
		{
			// Make a temporary copy of the event to avoid possibility of
			// a race condition if the last subscriber unsubscribes
			// immediately after the null check and before the event is raised.
			EventHandler tempEvent = ValueChanged;
			// Event will be null if there are no Subscribers
			if (tempEvent != null)
			{
				tempEvent(this,EventArgs.Empty);
			}
		}

		#endregion
	}

	/// <summary>
	/// This orders TickMarkItem objects by their Value converted to double, ascending.
	/// </summary>
	internal class ValueCompare : System.Collections.IComparer
	{
		public int Compare( object x, object y )
		{
			// An exception is thrown only when neither argument is a TickMarkItem; if just one is,
			// the cast below throws InvalidCastException.
			if( !(x is TickMarkItem) && !(y is TickMarkItem)) throw new ArgumentException("The objects to compare must be of type 'TickMarkItem'");
			double xValue = (double)((TickMarkItem)x).Value;
			double yValue = (double)((TickMarkItem)y).Value;
			return xValue.CompareTo(yValue);
		}
	}
	#endregion
}
