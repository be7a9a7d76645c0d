/*
 * AxisStyle holds the settings of one chart axis (scale bounds, log base, scale type, orientation,
 * line and tick appearance, position and visibility) and raises events so a host can rescale or
 * redraw when they change. Every setter compares with the current value first, so assigning an
 * equal value raises nothing. The four nested style objects are created on first read, and their
 * ValueChanged events are forwarded as StyleChanged. SuspendLayout sets a flag that mutes every
 * event except VisibleChanged until ResumeLayout clears it. Edits to Max, Min or StepScale clear
 * DefaultScale, and a ScaleType change sets it again.
 */
using System;
using System.ComponentModel;
using System.ComponentModel.Design;
using System.Drawing;
using System.Drawing.Drawing2D;
using Valdezo.Glib.Design.UIEditors;
using System.Drawing.Design;
using Valdezo.Glib.Axis.Label;
using Valdezo.Glib.Axis.Title;
using System.Xml.Serialization;

namespace Valdezo.Glib.Axis {
	/// <summary>
	/// ExpandableObjectConverter lets a property grid show this object as an expandable node, so
	/// its members can be edited in place under the owning property.
	/// </summary>
	[TypeConverterAttribute (typeof(ExpandableObjectConverter))]
	[Category ("Axes")]
	[Description ("Represents the style of a Axis.")]
	public class AxisStyle: IAxisStyle {

		#region Events
		/// <summary>
		/// Raised by Logbase, Max, Min and StepScale changes, but not while layout is suspended or
		/// while ScaleType is Class.
		/// </summary>
		[Category ("Behavior")]
		[Description ("Occurs when the Axis Scale has changed.")]
		public event EventHandler ScaleChanged;

		[Category ("Behavior")]
		[Description ("Occurs when type of the Axis Scale has changed.")]
		public event AxisScaleEventHandler ScaleTypeChanged;

		[Category ("Behavior")]
		[Description ("Occurs when type of the Axis Style has changed.")]
		public event EventHandler StyleChanged;

		[Category ("Behavior")]
		[Description ("Occurs when type of the Axis type has changed.")]
		public event EventHandler AxisTypeChanged;

		[Category ("Behavior")]
		[Description ("Occurs when the position of the axis was changed.")]
		public event EventHandler PositionChanged;

		/// <summary>
		/// Unlike the other events, this one still fires while layout is suspended, because
		/// OnVisibleChange does not check the flag.
		/// </summary>
		[Category ("Behavior")]
		[Description ("Occurs when the visible of the axis was changed.")]
		public event EventHandler VisibleChanged;

		[Category ("Behavior")]
		[Description ("Occurs when the fitborder value was changed.")]
		public event EventHandler FitBorderChanged;
		#endregion

		#region Constructors
		/// <summary>
		/// Fields are assigned directly rather than through the properties, so construction raises
		/// no events. The values match the DefaultValue attributes, and defaultScale starts true
		/// even though Max, Min and StepScale are all 0.
		/// </summary>
		public AxisStyle () {			
			this.max					= 0;
			this.min					= 0;
			this.stepscale				= 0;
			this.logbase				= 10;
			this.axisScaleType			= AxisScaleTypes.Auto;
			this.axisType				= AxisTypes.Horizontal;
			this.suspendLayout			= false;
			this.defaultScale			= true;
			this.visible				= true;
			this.fitBorder				= true;
			this.name					= "AxisStyle";
			this.majorTickmarkWidth		= 5;
			this.minorTickmarkWidth		= 3;
			this.majorTickmark			= TickMark.Outside;
			this.minorTickmark			= TickMark.None;
			this.position				= AxisPosition.Near;
			this.color					= Color.Black;
			this.thickness				= 1;
			this.dashStyle				= DashStyle.Solid;
			this.endCapStyle			= LineCap.Flat; 
			this.startCapStyle			= LineCap.Flat; 
		}
		#endregion

		#region Properties

		[Category ("Scale")]
		[NotifyParentPropertyAttribute (true)]
		[DefaultValue (true)]
		[Description ("Fit Data Series in Zero Line.")]
		public virtual bool FitBorder 
		{
			get { return this.fitBorder; }
			set 
			{
				if (this.fitBorder != value ) 
				{

					this.fitBorder = value;					
					this.OnFitBorderChanged (EventArgs.Empty);
				}
			}
		}


		[Category("Scale")]
		[NotifyParentPropertyAttribute (true)]
		[DefaultValue (10)]
		public virtual int Logbase 
		{
			get { return this.logbase; }
			set 
			{
				// Values 0 and 1 are silently ignored: the old base is kept and no event is
				// raised. For example, assigning 1 when the base is 10 leaves it at 10. Other
				// values, including negatives, are accepted.
				if (this.logbase != value && value != 0 && value != 1) 
				{

					this.logbase = value;					
					this.OnScaleChanged (EventArgs.Empty);
				}
			}
		}

		[Category ("Scale")]
		[NotifyParentPropertyAttribute (true)]
		[DefaultValue (typeof(decimal ),"0")]
		public virtual decimal Max {
			get { return this.max; }
			set {
				if (this.max != value ) {
					this.max = value;
					// Any accepted change marks the scale as user-set. Setting Max from 0 to 100
					// and back to 0 still leaves DefaultScale false, because only a ScaleType
					// change resets it.
					this.defaultScale = false;
					this.OnScaleChanged (EventArgs.Empty);
				}
			}
		}

		[Category ("Scale")]
		[NotifyParentPropertyAttribute (true)]
		[DefaultValue (typeof(decimal ),"0")]
		public virtual decimal Min {
			get { return this.min; }
			set {
				if (this.min != value ) {
					this.min = value;
					this.defaultScale = false;
					this.OnScaleChanged (EventArgs.Empty);
				}
			}
		}

		[Category ("Scale")]
		[NotifyParentPropertyAttribute (true)]
		[DefaultValue (0.0)]
		public virtual double StepScale {
			get { return this.stepscale; }
			set {
				if (this.stepscale != value ) {
					this.stepscale = value;
					// Like Max and Min, this clears DefaultScale. The comparison is exact double
					// equality, so even a tiny difference counts as a change.
					this.defaultScale = false;
					this.OnScaleChanged (EventArgs.Empty);
				}
			}
		}

		[Category ("Scale")]
		[NotifyParentPropertyAttribute (true)]
		[RefreshPropertiesAttribute(RefreshProperties.Repaint)]
		[DefaultValue (AxisScaleTypes.Auto)]
		public virtual AxisScaleTypes ScaleType {
			get { return this.axisScaleType; }
			set 
			{
				if (this.axisScaleType != value) 
				{
			
					this.axisScaleType = value;					
					// The event is raised before defaultScale is reset, so a handler that reads
					// DefaultScale during ScaleTypeChanged sees the value from before the change.
					// This event is not suppressed for the Class type, unlike ScaleChanged.
					this.OnScaleTypeChanged (new AxisScaleEventArgs (value));
					this.defaultScale = true;
				}
			}
		}

		[Category("Behavior")]
		[Description ("The type of the axis.")]
		public virtual AxisTypes AxisType {
			get { return this.axisType; }
			set {
				if (this.axisType != value) {
			
					this.axisType = value;					
					this.OnAxisTypeChanged (EventArgs.Empty);
				}
			}
		}

		[DesignerSerializationVisibility (DesignerSerializationVisibility.Content)]
		[Description ("The custom label style of the axis.")]
		[Category ("Appearance")]
		[NotifyParentPropertyAttribute (true)]
		[System.Web.UI.PersistenceMode (System.Web.UI.PersistenceMode.InnerProperty)]
		public Valdezo.Glib.Axis.Label.CustomAxisLabelStyle CustomLabel {			
			
			// The getter never returns null. If the setter stored null, the next read builds a
			// fresh object and subscribes to it. Creating it here raises no StyleChanged; only
			// later edits on the object do, through CustomAxisLabelChanged.
			get { 
		
				if (this.customLabel == null) 
				{ 
					
					this.customLabel = new Valdezo.Glib.Axis.Label.CustomAxisLabelStyle();
					this.customLabel.ValueChanged +=new EventHandler(this.CustomAxisLabelChanged);
				}

				return this.customLabel; 
			}

			set
			{
				if (this.customLabel!=value) 
				{ 
					// The old object is detached before it is replaced so that its later edits no
					// longer reach this axis. Removing with a new delegate works because delegates
					// with the same target and method compare equal.
					if (this.customLabel != null) this.customLabel.ValueChanged -=new EventHandler(this.CustomAxisLabelChanged);
					this.customLabel = value; 
					if (this.customLabel != null) this.customLabel.ValueChanged +=new EventHandler(this.CustomAxisLabelChanged);
					// A replacement raises StyleChanged once, including replacement by null.
					this.OnStyleChanged (EventArgs.Empty);
				}
			}
		}

		[DesignerSerializationVisibility (DesignerSerializationVisibility.Content)]
		[Description ("The label style of the axis.")]
		[Category ("Appearance")]
		[NotifyParentPropertyAttribute (true)]
		[System.Web.UI.PersistenceMode (System.Web.UI.PersistenceMode.InnerProperty)]
		public Valdezo.Glib.Axis.Label.AxisLabelStyle LabelStyle {
			
			// Same lazy create-and-subscribe pattern as CustomLabel. Edits on the label style
			// surface as StyleChanged via AxisLabelStyleChanged.
			get { 
				if (this.labelStyle == null) 
				{ 
					this.labelStyle = new Valdezo.Glib.Axis.Label.AxisLabelStyle();
					this.labelStyle.ValueChanged +=new EventHandler(this.AxisLabelStyleChanged);
				}

				return this.labelStyle; 
			}

			set
			{
				if (this.labelStyle != value) 
				{ 
					if (this.labelStyle != null) this.labelStyle.ValueChanged -=new EventHandler(this.AxisLabelStyleChanged);
					this.labelStyle = value; 
					if (this.labelStyle != null) this.labelStyle.ValueChanged +=new EventHandler(this.AxisLabelStyleChanged);
					this.OnStyleChanged (EventArgs.Empty);
				}
			}
		}

		[DesignerSerializationVisibility (DesignerSerializationVisibility.Content)]
		[Description ("Defines how numeric values or string label are formatted and displayed, depending on the culture.")]
		[Category ("Appearance")]
		[NotifyParentPropertyAttribute (true)]
		[System.Web.UI.PersistenceMode (System.Web.UI.PersistenceMode.InnerProperty)]
		public Valdezo.Glib.Axis.Label.LabelFormat LabelFormat{
			
			// Same lazy pattern, backed by the labelFomat field. Changes inside the format object
			// become StyleChanged via AxisLabelFormatChanged.
			get { 
				if (this.labelFomat == null) 
				{ 
					this.labelFomat = new Valdezo.Glib.Axis.Label.LabelFormat();
					this.labelFomat.ValueChanged +=new EventHandler(this.AxisLabelFormatChanged);
				}

				return this.labelFomat; 
			}

			set
			{
				if (this.labelFomat != value) 
				{ 
					if (this.labelFomat != null) this.labelFomat.ValueChanged -=new EventHandler(this.AxisLabelFormatChanged);
					this.labelFomat = value; 
					if (this.labelFomat != null) this.labelFomat.ValueChanged +=new EventHandler(this.AxisLabelFormatChanged);
					this.OnStyleChanged (EventArgs.Empty);
				}
			}
		}

		[DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
		[Description ("The title style of the axis.")]
		[NotifyParentPropertyAttribute (true)]
		[System.Web.UI.PersistenceMode (System.Web.UI.PersistenceMode.InnerProperty)]
		public Valdezo.Glib.Axis.Title.TitleStyle TitleStyle {
			
			// Same lazy pattern as the other nested styles, forwarded through TitleStyleChanged.
			get { 
				if (this.titleStyle == null) { 
					
					this.titleStyle = new Valdezo.Glib.Axis.Title.TitleStyle();
					this.titleStyle.ValueChanged +=new EventHandler(this.TitleStyleChanged);
				}

				return this.titleStyle; 
			}

			set
			{
				if (this.titleStyle != value) { 
				
					if (this.titleStyle != null) this.titleStyle.ValueChanged -=new EventHandler(this.TitleStyleChanged);
					this.titleStyle = value; 
					if (this.titleStyle != null) this.titleStyle.ValueChanged +=new EventHandler(this.TitleStyleChanged);
					this.OnStyleChanged (EventArgs.Empty);
				}
			}
		}

		[Category ("Appearance")]
		[NotifyParentPropertyAttribute (true)]
		[DefaultValue(LineCap.Flat)]
		[Editor ( typeof (EndCapStyleEditor),  typeof (System.Drawing.Design.UITypeEditor))]
		[Description ("The cap style used at the end of lines drawn with this Axis Appearance.")]
		public virtual LineCap EndCapStyle {
			get { return this.endCapStyle; }
			set {
				if (this.endCapStyle != value ) {
					this.endCapStyle = value;					
					this.OnStyleChanged (EventArgs.Empty);
				}
			}
		}

		[Category ("Appearance")]
		[NotifyParentPropertyAttribute (true)]
		[DefaultValue(LineCap.Flat)]
		[Editor ( typeof (EndCapStyleEditor), typeof (UITypeEditor))]
		[Description ("The cap style used at the end of lines drawn with this Axis Appearance.")]
		public virtual LineCap StartCapStyle {
			get { return this.startCapStyle; }
			set {
				if (this.startCapStyle != value ) {				
					this.startCapStyle = value;					
					this.OnStyleChanged (EventArgs.Empty);
				}
			}
		}

		[Category("Appearance")]
		[NotifyParentPropertyAttribute (true)]
		[DefaultValue(DashStyle.Solid)]
		[Editor ( typeof (DashStyleEditor),typeof (System.Drawing.Design.UITypeEditor))]
		[Description ("The style used for dashed lines drawn with this Axis Appearance.")]
		public virtual DashStyle DashStyle {
			get { return this.dashStyle; }
			set {
				// DashStyle.Custom is rejected silently, so assigning it keeps the previous style
				// and raises no event.
				if (this.dashStyle != value && value!=DashStyle.Custom ) {

					this.dashStyle = value;					
					this.OnStyleChanged (EventArgs.Empty);
				}
			}
		}

		[Category ("Appearance")]
		[NotifyParentPropertyAttribute (true)]
		[DefaultValue (typeof(int),"1")]
		[Description ("The width of the axis.")]
		public int Thickness {
			get { return this.thickness; }
			set {
				// No range check: any int, including zero or negatives, is stored and raises
				// StyleChanged.
				if (this.thickness != value ) {
					this.thickness = value;					
					this.OnStyleChanged (EventArgs.Empty);
				}
			}
		}

		[Category ("Appearance")]
		[NotifyParentPropertyAttribute (true)]
		[DefaultValue (typeof(Color ),"Black")]
		[Description ("The color of the axis.")]
		public virtual Color Color {
			get { return this.color; }
			set {
				if (this.color != value ) {
					this.color = value;					
					this.OnStyleChanged (EventArgs.Empty);
				}
			}
		}

		[Category ("Design")]
		[Description ("The name of the axis.")]
		public virtual string Name {
			get { return this.name; }
			set {
				// String equality compares by value, so assigning an equal string raises nothing.
				// Renaming raises StyleChanged.
				if (this.name != value ) {
                    this.name = value;                    
                    this.OnStyleChanged(EventArgs.Empty);
                }
            }
        }
		
		[Category ("Appearance")]
		[NotifyParentPropertyAttribute (true)]
		[DefaultValue (TickMark.Outside)]
		[Description ("The major tickmark style of this axis.")]
		public  TickMark MajorTickMark {
			get { return this.majorTickmark; }
			set {
				if (this.majorTickmark != value ) {
					this.majorTickmark = value;					
					this.OnStyleChanged (EventArgs.Empty);
				}
			}
		}
		
		[Category ("Appearance")]
		[NotifyParentPropertyAttribute (true)]
		[DefaultValue (5)]
		[Description ("The width of major tickmark.")]
		public int MajorTickMarkWidth {
			get { return this.majorTickmarkWidth; }
			set {
				// Negative widths are ignored silently; 0 is accepted. For example, assigning -2
				// when the width is 5 leaves it at 5.
				if (this.majorTickmarkWidth != value && value >=0 ) {

					this.majorTickmarkWidth = value;					
					this.OnStyleChanged (EventArgs.Empty);
				}
			}
		}
		
		[Category ("Appearance")]
		[NotifyParentPropertyAttribute (true)]
		[DefaultValue (TickMark.None)]
		[Description ("The minor tickmark style of this axis.")]
		public TickMark MinorTickMark {
			get { return this.minorTickmark; }
			set {
				if (this.minorTickmark != value ) {
					this.minorTickmark = value;					
					this.OnStyleChanged (EventArgs.Empty);
				}
			}
		}
		
		[Category ("Appearance")]
		[NotifyParentPropertyAttribute (true)]
		[DefaultValue (3)]
		[Description ("The width of minor tickmark.")]
		public int MinorTickMarkWidth {
			get { return this.minorTickmarkWidth; }
			set {
				// Same rule as MajorTickMarkWidth: values below 0 are dropped without an event.
				if (this.minorTickmarkWidth != value && value >=0 ) {
					this.minorTickmarkWidth = value;					
					this.OnStyleChanged (EventArgs.Empty);
				}
			}
		}

		[Category("Behavior")]
		[NotifyParentPropertyAttribute (true)]
		[DefaultValue (AxisPosition.Near)]
		[Description ("The alignment of a axis to layout position.")]
		public virtual AxisPosition Position {
			get { return this.position; }
			set {
				// This raises PositionChanged rather than StyleChanged, so listeners that only
				// watch StyleChanged miss position moves.
				if (this.position != value ) {
					this.position = value;					
					this.OnPositionChanged (EventArgs.Empty);
				}
			}
		}		
		
		[Category("Behavior")]
		[NotifyParentPropertyAttribute (true)]
		[DefaultValue (true)]
		[RefreshPropertiesAttribute(RefreshProperties.Repaint)]
		[Description ("A value indicating whether the axis is displayed.")]
		public bool Visible {
			get { return this.visible; }
			set {
				if (this.visible != value ) {
					this.visible = value;					
					this.OnVisibleChange (EventArgs.Empty);
				}
			}
		}

		[Browsable(false)]	
		[DesignerSerializationVisibility (DesignerSerializationVisibility.Hidden)]
		public bool DefaultScale {
			get { return this.defaultScale; }
		}

		[Browsable(false)]
		[DesignerSerializationVisibility (DesignerSerializationVisibility.Hidden)]
		public ILabelFormat CustomLabelFormat {
			get { return this.iLabelFormat; }
			set {
				if (this.iLabelFormat != value) {					
					this.iLabelFormat = value;					
					this.OnStyleChanged (EventArgs.Empty);
				}
			}
		}

		/// <summary>
		/// The flag is a plain bool, not a counter. Nested suspend calls do not stack, and a single
		/// ResumeLayout ends the suspension.
		/// </summary>
		public void SuspendLayout () 
		{
			this.suspendLayout = true;
		}

		public void ResumeLayout (Boolean perform) 
		{
			// The flag is cleared before the events below are raised, because the On methods drop
			// events while it is set.
			this.suspendLayout = false;
			
			// Only StyleChanged and PositionChanged are raised on resume. Scale, scale type, axis
			// type and fit-border changes made while suspended are not replayed, so listeners for
			// those events never learn of them.
			if (perform) 
			{
				this.OnStyleChanged (EventArgs.Empty);
				this.OnPositionChanged (EventArgs.Empty);
			}
		}
		#endregion

		#region Eventhandling
		/// <summary>
		/// All four forwarding handlers pass the nested object's EventArgs on, but StyleChanged is
		/// raised with this axis as sender, not the nested object.
		/// </summary>
		private void CustomAxisLabelChanged (object sender,EventArgs e) 
		{
			this.OnStyleChanged (e);
		}

		protected virtual void OnVisibleChange (EventArgs e) 
		{
			if (this.VisibleChanged != null) 
				VisibleChanged(this, e);
		}


		private void AxisLabelStyleChanged (object sender,EventArgs e) 
		{
			this.OnStyleChanged (e);
		}

		private void AxisLabelFormatChanged (object sender,EventArgs e) 
		{
			this.OnStyleChanged (e);
		}

		private void TitleStyleChanged (object sender,EventArgs e) 
		{
			this.OnStyleChanged (e);
		}

		protected virtual void OnStyleChanged (EventArgs e) 
		{
			// Both a subscriber and an unsuspended state are required. Events skipped here are not
			// queued for later.
			if (this.StyleChanged!=null && !this.suspendLayout) StyleChanged(this,e);			
		}

		protected virtual void OnScaleChanged (EventArgs e) 
		{		
			// With ScaleType set to Class, Logbase, Max, Min and StepScale changes still update
			// their fields but raise no ScaleChanged.
			if (this.ScaleChanged!=null && !this.suspendLayout && this.axisScaleType!=AxisScaleTypes.Class) 
				ScaleChanged(this,e);

		}

		protected virtual void OnScaleTypeChanged (AxisScaleEventArgs e) 
		{		
			if (this.ScaleTypeChanged!=null && !this.suspendLayout) 
				ScaleTypeChanged(this,e);

		}

		protected virtual void OnAxisTypeChanged (EventArgs e) 
		{		
			if (this.AxisTypeChanged!=null && !this.suspendLayout) AxisTypeChanged(this,e);		
		}

		protected virtual void OnPositionChanged (EventArgs e) 
		{		
			if (this.PositionChanged!=null && !this.suspendLayout) PositionChanged(this,e);		
		}

		protected virtual void OnFitBorderChanged (EventArgs e) 
		{		
			if (this.FitBorderChanged!=null && !this.suspendLayout) FitBorderChanged(this,e);		
		}
		#endregion

		#region Private fields
		private decimal max,min;
		private int logbase;
		private double stepscale;
		private AxisScaleTypes axisScaleType;
		private AxisTypes axisType;
		private bool fitBorder;
		/// <summary>
		/// Protected so that subclasses can read or toggle the suspension that every On method
		/// except OnVisibleChange consults.
		/// </summary>
		protected bool suspendLayout;
		/// <summary>
		/// Set true by the constructor and by ScaleType changes, and set false by Max, Min or
		/// StepScale changes; exposed through DefaultScale.
		/// </summary>
		private bool defaultScale;

		private string name;

		private TickMark majorTickmark,minorTickmark;
		private int majorTickmarkWidth,minorTickmarkWidth;		
		private AxisPosition position;
		private bool visible;
		private Color color;
		private int thickness;
		private DashStyle dashStyle;
		private LineCap endCapStyle;		
		private LineCap startCapStyle;	
		private AxisLabelStyle labelStyle;
		/// <summary>
		/// Backing field for the LabelFormat property; it stays null until that property is first
		/// read or assigned.
		/// </summary>
		private LabelFormat labelFomat;
		private TitleStyle titleStyle;
		private  CustomAxisLabelStyle customLabel;
		/// <summary>
		/// Backing field for CustomLabelFormat, stored as given, with no event subscription and no
		/// lazy creation.
		/// </summary>
		private ILabelFormat iLabelFormat;
		#endregion
	}
}
