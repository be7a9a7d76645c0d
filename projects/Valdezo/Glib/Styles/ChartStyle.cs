/*
 * Holds the chart-wide style settings of the chart control and turns changes in them, or in the
 * objects it owns, into StyleChanged notifications. Nested objects such as the wall, focus, marker
 * settings, data point labels, series collection and the per-chart-type property sets have their
 * own change events wired to OnStyleChanged. View, Cluster, MultiDataBinding and the series
 * collection also raise events of their own. Clone copies another instance through the public
 * setters, so the usual events fire while copying. GenerateXmlStyle flattens the settings into a
 * dictionary and RetrieveXmlStyle reads them back from XML child elements; both handle only the
 * one property set that matches the current chart type.
 */
using System;
using System.ComponentModel;
using System.Web.UI;
using System.Drawing;

using System.Xml;

using Valdezo.Utils.Serialization;
using Valdezo.Utils.Debug;
using Valdezo.Glib.Container;

using Valdezo.Charts;
using Valdezo.Charts.Custom;
using Valdezo.Charts.Multiple;
using Valdezo.Charts.HightLowOpenClose;
using Valdezo.Charts.Bar;
using Valdezo.Charts.Doughnut;
using Valdezo.Charts.Bubble;
using Valdezo.Charts.Area;
using Valdezo.Charts.Pie;
using Valdezo.Charts.Line;
using Valdezo.Charts.Scatter;
using Valdezo.Advanced;

using Valdezo.Elements.Background;
using Valdezo.Elements.Markers;
using Valdezo.Glib.Design.Attributes;
using Valdezo.Glib.Design.TypeConverters;

namespace Valdezo.Glib.Styles
{					
	/// <summary>
	/// Represents the Chart Style in the Chart Control.
	/// </summary>
	[
	TypeConverterAttribute(typeof(ChartStyleWebTypeConverter)),
	DefaultPropertyAttribute("Series")
	]
	public partial class ChartStyle : ElementStyle, IStyleSerializer
	{
		/// <summary>
		/// Selects which per-chart property set GenerateXmlStyle and RetrieveXmlStyle handle. It
		/// starts as Bar, which matches none of their switch cases, so until it changes neither
		/// method touches a property set.
		/// </summary>
		private ChartTypes	chartType = ChartTypes.Bar;
		/// <summary>
		/// Gates Depth: the stored depth is only visible and only settable while this is View3D.
		/// </summary>
		private ChartViews	view = ChartViews.View2D;

		private bool		useGrid = true;
		private bool		useAxis = true;

		private bool		showMarker;
		/// <summary>
		/// Backing value of Spanning. The setter keeps X, Y, Width and Height each within 0..100.
		/// </summary>
		private Rectangle	gap;
		private Focus		focus;
		private bool		cluster = true;
		private bool		multiDataBinding;
		private bool		stacked;
		private bool		showWall;

		private Font		font;


		private LineProperties			lineChartProp;
		private CustomProperties		customProp;
		private PieProperties			pieChartProp;
		private BarProperties			barChartProp;
		private BubbleProperties		bubbleChartProp;
		private AreaProperties			areaChartProp;
		private ScatterProperties		scatterPlotChartProp;
		private HightLowOpenCloseProperties	hightLowOpenCloseChartProp;
		private DoughnutProperties		doughnutChartProp;
		private CandleStickProperties		candleChartProp;

		/// <summary>
		/// Change handler is attached by the MarkerProperties setter or by BindingStyle; Clone and
		/// GenerateXmlStyle dereference it, so it must be set before they run.
		/// </summary>
		private MarkerProperties		markerProperties;

		/// <summary>
		/// Read and written only through DataPointLabel or BindingStyle. Clone calls
		/// DataPointLabel.Clone on it, so it must not be null there.
		/// </summary>
		DataPointLabelStyle				datapointStyle;
		/// <summary>
		/// Stays null until EmptyDataPointStyle is first read, which then creates it.
		/// </summary>
		EmptyDataPointStyle				emptyDataPointStyle;

		#region protected member variables
		/// <summary>
		/// Null until Series is first read.
		/// </summary>
		protected SeriesCollection	seriesCols;
		#endregion

		private WallStyle				wall;
		private float					wallWidth;
		/// <summary>
		/// The stored size survives a switch to 2D even though the Depth getter reports Size.Empty
		/// there.
		/// </summary>
		private Size					depth = new Size();	// Default Value for DEPTH is 0px
		private bool					outlineSameColor;
		private bool					zeroAxis = true;
		/// <summary>
		/// Readonly, so it can only be assigned in a constructor. It is handed to the
		/// SeriesCollection and to each lazily created property set.
		/// </summary>
		protected readonly bool			WebMode;

		/// <summary>
		/// Occurs when Plot(Views) was Changed.
		/// </summary>
		[
		Description("Occurs when Plot(Views) was Changed.")
		]
		public event EventHandler		PlotChanged;

		/// <summary>
		/// Occures when Cluster was Changed.
		/// </summary>
		[
		Description("Occures when Cluster was Changed.")
		]
		public event EventHandler		ClusterChanged;

		/// <summary>
		/// Occurs when Series was Changed.
		/// </summary>
		[
		Description("Occurs when Series was Changed.")
		]
		public event EventHandler		SeriesChanged;

		/// <summary>
		/// Occurs when MultiDataBindingChanged Value was Changed.
		/// </summary>
		[
		Description("Occurs when MultiDataBindingChanged Value was Changed.")
		]
		public event EventHandler		MultiDataBindingChanged;
		/// <summary>
		/// Delegates to the bool overload, passing true.
		/// </summary>
		public ChartStyle():this(true) {}

		/// <summary>
		/// Copies the source settings through this instance's setters, so each changed value can
		/// raise StyleChanged, and View can raise PlotChanged. Returns true when all steps finish.
		/// The first exception returns false, and settings already copied stay in place. View is
		/// set before Depth, which lets Depth pass the 3D check. Example: a 3D source with depth
		/// (10,10) makes this View3D first, then Depth (10,10) is accepted. A 2D source reports
		/// Depth as Size.Empty, the setter ignores it, and this instance keeps its stored depth.
		/// </summary>
		public bool Clone(ChartStyle chartStyle)
		{
			try
			{
				ChartType = chartStyle.ChartType;
				View = chartStyle.View;

				this.Axis					= chartStyle.Axis;
				
				// BackgroundObject and DataPointLabel are cloned in place, not replaced, so the
				// handlers already attached to those objects stay attached.
				this.BackgroundObject.Clone(chartStyle.BackgroundObject);
				this.ChartPalette			= chartStyle.ChartPalette;
				this.DataPointLabel.Clone(chartStyle.DataPointLabel);
				
				this.Depth					= chartStyle.Depth;
				this.Grid					= chartStyle.Grid;

				this.Marker					= chartStyle.Marker;				
				// Only MarkerSize and MarkerType are copied. This instance keeps its own
				// MarkerProperties object and the handler on it.
				this.MarkerProperties.MarkerSize	= chartStyle.MarkerProperties.MarkerSize;
				this.MarkerProperties.MarkerType	= chartStyle.MarkerProperties.MarkerType;

				this.OutLineSameColor		= chartStyle.OutLineSameColor;

				this.Spanning				= chartStyle.Spanning;
				
				this.View					= chartStyle.View;

				// Wall flags are copied onto the existing WallStyle. A null Wall on either side
				// throws, and the method returns false.
				this.Wall.Back				= chartStyle.Wall.Back;
				this.Wall.Bottom			= chartStyle.Wall.Bottom;
				this.Wall.Left				= chartStyle.Wall.Left;
				this.Wall.Right				= chartStyle.Wall.Right;
				this.Wall.Top				= chartStyle.Wall.Top;
				
				this.WallWidth				= chartStyle.WallWidth;
				

				// Focus is updated field by field on the existing object, so its ValueChanged hook
				// stays in place.
				this.Focus.X				= chartStyle.Focus.X;
				this.Focus.Y				= chartStyle.Focus.Y;

				// These go through the lazy properties on both sides, so a property set that was
				// never created is created before it is copied.
				this.AreaProperties.Clone(chartStyle.AreaProperties);
				this.BarProperties.Clone(chartStyle.BarProperties);
				this.BubbleProperties.Clone(chartStyle.BubbleProperties);
				this.CandleStickProperties.Clone(chartStyle.CandleStickProperties);
				this.DoughnutProperties.Clone(chartStyle.DoughnutProperties);
				this.HightLowOpenCloseProperties.Clone(chartStyle.HightLowOpenCloseProperties);
				this.LineProperties.Clone(chartStyle.LineProperties);
				this.PieProperties.Clone(chartStyle.PieProperties);
				// CustomProperties is not among the sets copied here.
				this.ScatterProperties.Clone(chartStyle.ScatterProperties);
				
				return true;
			}catch{
				return false;
			}
		}

		/// <summary>
		/// With optimized false this simply runs the full Clone. With true it copies the same
		/// settings except the nine per-chart property sets, so those lazy objects are neither
		/// created nor copied.
		/// </summary>
		public bool Clone(ChartStyle chartStyle, bool optimized)
		{
			try
			{
				if(!optimized)
				{
					return Clone(chartStyle);
				}

				ChartType = chartStyle.ChartType;
				View = chartStyle.View;

				this.Axis					= chartStyle.Axis;
				
				this.BackgroundObject.Clone(chartStyle.BackgroundObject);
				this.ChartPalette			= chartStyle.ChartPalette;
				this.DataPointLabel.Clone(chartStyle.DataPointLabel);
				
				this.Depth					= chartStyle.Depth;
				this.Grid					= chartStyle.Grid;

				this.Marker					= chartStyle.Marker;				
				this.MarkerProperties.MarkerSize	= chartStyle.MarkerProperties.MarkerSize;
				this.MarkerProperties.MarkerType	= chartStyle.MarkerProperties.MarkerType;

				this.OutLineSameColor		= chartStyle.OutLineSameColor;

				this.Spanning				= chartStyle.Spanning;
				
				this.View					= chartStyle.View;

				this.Wall.Back				= chartStyle.Wall.Back;
				this.Wall.Bottom			= chartStyle.Wall.Bottom;
				this.Wall.Left				= chartStyle.Wall.Left;
				this.Wall.Right				= chartStyle.Wall.Right;
				this.Wall.Top				= chartStyle.Wall.Top;
				
				this.WallWidth				= chartStyle.WallWidth;
				

				this.Focus.X				= chartStyle.Focus.X;
				this.Focus.Y				= chartStyle.Focus.Y;
				return true;
			}catch{
				return false;
			}
		}

		/// <summary>
		/// The forground color used to display text and graphics in the chart.
		/// </summary>
		[
		DescriptionAttribute("The forground color used to display text and graphics in the chart."),		
		ChartBrowsableProperties(false),		
		DefaultValueAttribute(typeof(Color), "ControlText"),
		NotifyParentPropertyAttribute(true)
		]
		public override Color ForeColor
		{			
			get
			{
				// Pass-through to the base property; the override carries the attributes above.
				return base.ForeColor;
			}
			set
			{
				base.ForeColor = value;
			}
		}

		/// <summary>
		/// The font style.
		/// </summary>
		[
		DescriptionAttribute("The font style."),		
		NotifyParentPropertyAttribute(true),
		ChartBrowsableProperties(false),
		DefaultValueAttribute(typeof(Font), "Tahoma, 8")
		]
		public Font Font
		{			
			get
			{
				return font;
			}
			set
			{
				// The font is stored without raising StyleChanged, so listeners are not told of a
				// font change.
				if(font != value)
					font = value;
			}
		}

		/// <summary>
		/// Indicates whether several points are clustered or not.
		/// </summary>
		[
		ChartBrowsableProperties(true),
		DefaultValueAttribute(true),
		NotifyParentPropertyAttribute(true)
		]
		public virtual bool	Cluster
		{
			get
			{
				return cluster;
			}
			set
			{
				// The equality check means assigning the current value raises nothing. On a real
				// change, StyleChanged is raised before ClusterChanged.
				if(cluster != value)
				{			
					cluster = value;

					OnStyleChanged();

					if(ClusterChanged != null)
					{
						ClusterChanged(this, EventArgs.Empty);				
					}
				}
			}
		}

		/// <summary>
		/// A stacked value.
		/// </summary>
		[
		DescriptionAttribute("A stacked value."),
		ChartBrowsableProperties(true),
		DefaultValueAttribute(false),
		NotifyParentPropertyAttribute(true)
		]
		public virtual bool	Stacked
		{
			get
			{
				return stacked;
			}
			set
			{
				// A real change raises only StyleChanged; Stacked has no dedicated event.
				if(stacked != value)
				{			
					stacked = value;

					OnStyleChanged();
				}
			}
		}

		
		/// <summary>
		/// The Focus which shows the start chart.
		/// </summary>
		[
		ChartBrowsableProperties(false),
		DefaultValueAttribute(true),
		NotifyParentPropertyAttribute(true),
		PersistenceModeAttribute(PersistenceMode.InnerProperty)
		]
		public virtual Focus Focus
		{			
			get		{	return focus;}
			set
			{
				// Assigning a new Focus raises StyleChanged and moves the ValueChanged hook to the
				// new object.
				if(focus != null)
					focus.ValueChanged -= new EventHandler(this.ChartStyle_FocusValueChanged);
				focus = value;
				if(focus != null)
					focus.ValueChanged += new EventHandler(this.ChartStyle_FocusValueChanged);
				// Raised on every assignment, because this setter has no equality check. Assigning
				// the same Focus again unhooks it, re-hooks it and still notifies.
				OnStyleChanged();
			}
		}

		/// <summary>
		/// Determines wall control.
		/// </summary>
		[
		DescriptionAttribute("Determines wall control."),
		DesignerSerializationVisibility(DesignerSerializationVisibility.Content),
		ChartBrowsableProperties(false),
		NotifyParentPropertyAttribute(true),
		PersistenceModeAttribute(PersistenceMode.InnerProperty)
		]
		public virtual WallStyle Wall
		{
			get {
					return wall;
				}
			
			set{
					// Replacing the wall raises StyleChanged and moves the ValueChanged hook to
					// the new object.
					if(wall != value)
					{
						if(wall != null)
							wall.ValueChanged -= new EventHandler(this.Wall_ValueChanged);
						wall = value;
						if(wall != null)
							wall.ValueChanged += new EventHandler(this.Wall_ValueChanged);
						OnStyleChanged();
					}
				}
		}
		
		/// <summary>
		/// The Wall tickness in view3D.
		/// </summary>
		[
		DescriptionAttribute("The Wall tickness in view3D."),		
		NotifyParentPropertyAttribute(true),
		ChartBrowsableProperties(false),
		DefaultValueAttribute(5.0f)
		]
		public virtual float WallWidth
		{
			get {
					return wallWidth;
				}
			
			set{
					// Exact float comparison; any different value, zero or negative included, is
					// stored and notified.
					if(wallWidth != value)
					{
						wallWidth = value;
						OnStyleChanged();
					}
				}
		}

		/// <summary>
		/// Depth Properites of Perspective Only.
		/// </summary>
		[
		DefaultValueAttribute(typeof(Size), "0,0"),
		DescriptionAttribute("Depth Properites of Perspective Only."),
		NotifyParentPropertyAttribute(true),
		ChartBrowsableProperties(false)
		]
		public virtual Size	Depth
		{
			get {
				// Example: with depth stored as (20,15) and View2D, the getter returns 0,0.
				// Switching View to View3D makes (20,15) visible again without setting Depth.
				if(view == ChartViews.View3D)
					return depth;
				else
					return Size.Empty;
			}
			
			set	{
					// Outside View3D the assignment is silently dropped. Callers must set View to
					// View3D first for a new depth to stick.
					if((depth != value) && (view == ChartViews.View3D))
					{
						depth = value;
						OnStyleChanged();
					}
				}
		}

		/// <summary>
		/// Indicated whether all the series is outline same color.
		/// </summary>
		[
		DescriptionAttribute("Indicated whether all the series is outline same color."),
		DefaultValueAttribute(false),
		NotifyParentPropertyAttribute(true),
		ChartBrowsableProperties(false)
		]
		public virtual bool	OutLineSameColor
		{
			get 
			{
				return outlineSameColor;
			}
			
			set	{
					if(outlineSameColor != value)
					{						
						outlineSameColor = value;
						OnStyleChanged();
					}
				}
		}

		/// <summary>
		/// A value indicating whether the Wall is shon or hidden.
		/// </summary>
		[
		DescriptionAttribute("A value indicating whether the Wall is shon or hidden."),
		ChartBrowsableProperties(false),
		DefaultValueAttribute(true),
		NotifyParentPropertyAttribute(true)
		]
		public virtual bool	ShowWall
		{
			get
			{
				return showWall;
			}
			set
			{
				if(showWall != value)
				{			
					showWall = value;

					OnStyleChanged();
				}
			}
		}

		/// <summary>
		/// Indicates whether or not to draw the marker.
		/// </summary>
		[
		DescriptionAttribute("Indicates whether or not to draw the marker."),
		ChartBrowsableProperties(false),
		DefaultValueAttribute(false),
		NotifyParentPropertyAttribute(true)
		]
		public virtual bool	Marker
		{
			get
			{
				return showMarker;
			}
			set
			{
				// Besides StyleChanged, this flag decides through ShouldSerializeMarkerProperties
				// whether MarkerProperties is persisted by the designer.
				if(showMarker != value)
				{			
					showMarker = value;

					OnStyleChanged();
				}
			}
		}

		/// <summary>
		/// Indicates whether or not to draw the Axis.
		/// </summary>
		[
		DescriptionAttribute("Indicates whether or not to draw the Axis."),
		ChartBrowsableProperties(false),
		NotifyParentPropertyAttribute(true),
		DefaultValueAttribute(true)
		]
		public virtual bool	Axis
		{
			get
			{
				return useAxis;
			}
			set
			{
				if(useAxis != value)
				{
					useAxis = value;

					OnStyleChanged();
				}
			}
		}

		/// <summary>
		/// Indicates whether or not to draw the Zero Axis.
		/// </summary>
		[
		DescriptionAttribute("Indicates whether or not to draw the Zero Axis."),
		ChartBrowsableProperties(false),
		NotifyParentPropertyAttribute(true),
		DefaultValueAttribute(true)
		]
		public virtual bool ZeroAxis
		{
			get
			{
				return zeroAxis;
			}
			set
			{
				if(zeroAxis != value)
				{
					zeroAxis = value;

					OnStyleChanged();
				}
			}
		}

		/// <summary>
		/// Indicates whether or not to draw the Grid.
		/// </summary>
		[
		DescriptionAttribute("Indicates whether or not to draw the Grid."),
		NotifyParentPropertyAttribute(true),
		ChartBrowsableProperties(false),
		DefaultValueAttribute(true)
		]
		public virtual bool	Grid
		{
			get
			{
				return useGrid;
			}
			set
			{
				if(useGrid != value)
				{
					useGrid = value;

					OnStyleChanged();
				}
			}
		}

		/// <summary>
		/// Margin of the chart space.
		/// </summary>
		[
		DescriptionAttribute("Margin of the chart space."),
		NotifyParentPropertyAttribute(true),
		ChartBrowsableProperties(false),
		DefaultValueAttribute(typeof(Rectangle), "5,5,95,95")
		]
		public virtual Rectangle Spanning
		{
			get
			{
				return gap;
			}
			set
			{				
				if(gap != value)
				{
					// An out-of-range rectangle is ignored as a whole: the previous value stays
					// and no event fires. Example: (5,5,95,95) is accepted, while (5,5,120,95) is
					// dropped because its Width exceeds 100. Only the range 0..100 is checked, so
					// X plus Width may exceed 100.
					if(value.X < 0 || value.X > 100 || value.Y < 0 || value.Y > 100 || 
					   value.Width < 0 || value.Width > 100 || value.Height < 0 || value.Height > 100)
						return;


					gap = value;

					OnStyleChanged();
				}
			}
		}

		/// <summary>
		/// A value indicating whether multiple data can be binding(used for MultipleChart and HorizontalMultitleChart Only).
		/// </summary>
		[
		DescriptionAttribute("A value indicating whether multiple data can be binding(used for MultipleChart and HorizontalMultitleChart Only)."),
		ChartBrowsableProperties(true),
		NotifyParentPropertyAttribute(true),
		DefaultValueAttribute(false)
		]
		public virtual bool MultiDataBinding
		{
			get
			{
				return multiDataBinding;
			}
			set
			{
				if(multiDataBinding != value)
				{
					// A real change raises MultiDataBindingChanged only; no StyleChanged is
					// raised.
					multiDataBinding = value;

					if(MultiDataBindingChanged != null)
					{
						MultiDataBindingChanged(this, EventArgs.Empty);				
					}
				}
			}
		}
		
		/// <summary>
		/// The Series Collection for the multiple and horizontal multiple chart.
		/// </summary>
		[
		DescriptionAttribute("The Series Collection for the multiple and horizontal multiple chart."),		
		ChartBrowsableProperties(true),
		DesignerSerializationVisibility(DesignerSerializationVisibility.Content),
		PersistenceModeAttribute(PersistenceMode.InnerProperty)
		]
		public virtual SeriesCollection Series
		{
			get
			{								
				// Created on first read, with no setter. The collection's Changed event feeds
				// StyleChanged, and its SeriesChanged event feeds this class's SeriesChanged.
				if(seriesCols == null)
				{
					seriesCols = this.CreateItemsCollection();
					seriesCols.Changed			+= new EventHandler(this.Series_StyleChanged);
					// Forwards collection changes to SeriesChanged, so handlers added later are
					// reached as well.
					seriesCols.SeriesChanged	+= this.Series_SeriesChanged;
				}

				return seriesCols;
			}
		}


		/// <summary>
		/// Creates the items collection
		/// </summary>
		/// <returns></returns>
		private SeriesCollection CreateItemsCollection()
		{
			// The collection receives this style's WebMode at creation.
			return new SeriesCollection(WebMode);
		}


		/// <summary>
		/// Indicates whether or not to draw the Label at DataPoint.
		/// </summary>
		[
		DescriptionAttribute("Indicates whether or not to draw the Label at DataPoint."),
		DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden),
		Browsable(false)
		]
		public virtual DataPointLabelStyle DataPointLabel
		{
			get
			{
				return datapointStyle;
			}
			set
			{
				// Swaps the ValueChanged hook from the old object to the new one before notifying.
				// Null is accepted, but Clone and BindingStyle dereference this object.
				if(datapointStyle != value)
				{
					if(datapointStyle != null)
						datapointStyle.ValueChanged -= new EventHandler(this.ChartStyle_DataPointChanged);
					datapointStyle = value;
					if(datapointStyle != null)
						datapointStyle.ValueChanged += new EventHandler(this.ChartStyle_DataPointChanged);
					
					OnStyleChanged();
				}
			}
		}

		/// <summary>
		/// The Style for Empty DataPoint
		/// </summary>
		[
		Browsable(false),
		DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)
		]
		public virtual EmptyDataPointStyle EmptyDataPointStyle
		{
			get
			{
				// Lazily created on first read and hooked so that its StyleChanged is re-raised as
				// this style's StyleChanged.
				if(emptyDataPointStyle == null)
				{
					emptyDataPointStyle			= new EmptyDataPointStyle();
					// Forwards changes of this object to StyleChanged.
					emptyDataPointStyle.StyleChanged += this.EmptyDataPoint_StyleChanged;
				}

				return emptyDataPointStyle;
			}
			set
			{
				// Unlike most setters here, a replacement raises no StyleChanged. Assigning null
				// means the next read builds a new default instance.
				if(emptyDataPointStyle != value)
				{
					if(emptyDataPointStyle != null)
						emptyDataPointStyle.StyleChanged -= this.EmptyDataPoint_StyleChanged;

					emptyDataPointStyle			= value;

					// The handler is moved from the old object to the new one.
					if(emptyDataPointStyle != null)
						emptyDataPointStyle.StyleChanged += this.EmptyDataPoint_StyleChanged;
				}
			}
		}

		/// <summary>
		/// Indicates and determines the chart type in the control.
		/// </summary>
		[
		Browsable(false),
		DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)
		]
		public virtual ChartTypes ChartType
		{
			get
			{
				return chartType;
			}
			set
			{
				// No equality check and no event. The value only changes which property set the
				// XML methods handle.
				chartType = value;
			}
		}

		/// <summary>
		/// Indicates and determines the chart view(e.g. 2D, 3D, Perspective) in the control.
		/// </summary>
		[
		Browsable(false),
		DefaultValueAttribute(ChartViews.View2D),
		RefreshProperties(RefreshProperties.Repaint),
		DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)
		]
		public virtual ChartViews View
		{
			get
			{
				return view;
			}
			set
			{				
				// A real change raises PlotChanged but not StyleChanged. It also changes what
				// Depth reports and whether Depth can be set.
				if(view != value)
				{
					view = value;

					OnPlotChanged();
				}
			}
		}

		/// <summary>
		/// Reprensents Background of the chart
		/// </summary>
		[
		NotifyParentPropertyAttribute(true),
		DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden),
		Browsable(false)
		]
		public override BackgroundStyle BackgroundObject
		{
			get
			{
				// Pass-through to the base property; Clone copies its content rather than the
				// reference.
				return base.BackgroundObject;
			}
			set
			{
				base.BackgroundObject = value;
			}
		}

		/// <summary>
		/// Reprensents color pallete of the Chart.
		/// </summary>
		[
		DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden),
		Browsable(false)
		]
		public override ColorPalette ColorPalette
		{
			get
			{
				// Pass-through. Its Palettes value seeds SeriesColor when the Area, Pie, Doughnut,
				// Bar and Scatter sets are first created.
				return base.ColorPalette;
			}
			set
			{
				base.ColorPalette = value;
			}
		}

		/// <summary>
		/// Representes Marker Properies in the control.
		/// </summary>
		[
		DesignerSerializationVisibility(DesignerSerializationVisibility.Content),
		ChartBrowsableProperties(false),
		TypeConverterAttribute(typeof(ExpandableObjectConverter)),
		NotifyParentPropertyAttribute(true)
		]
		public virtual MarkerProperties MarkerProperties
		{
			get
			{
				return this.markerProperties;
			}
			set
			{
				// Moves the PropertiesChanged hook to the new object and then raises StyleChanged.
				// Clone, GenerateXmlStyle and BindingStyle expect a non-null value.
				if(markerProperties != value)
				{
					if(markerProperties != null)
						markerProperties.PropertiesChanged -= new EventHandler(this.MarkerProp_Changed);
					markerProperties = value;
					if(markerProperties != null)
						markerProperties.PropertiesChanged += new EventHandler(this.MarkerProp_Changed);

					OnStyleChanged();
				}
			}
		}

		/// <summary>
		/// All other chart properites which can be displayed.
		/// </summary>
		[
		DesignerSerializationVisibility(DesignerSerializationVisibility.Content),
		PersistenceMode(PersistenceMode.InnerProperty),
		ChartBrowsableProperties(true),
		NotifyParentPropertyAttribute(true)
		]
		public virtual CustomProperties CustomProperties
		{
			get
			{
				// Created on first read with this style's WebMode and a PropertiesChanged hook to
				// OnPropertiesChanged, so its edits raise StyleChanged. The setter stores the
				// given object without hooking it or notifying. A null assignment makes the next
				// read build a fresh instance.
				if(customProp == null)
				{
					customProp = new CustomProperties();
					customProp.WebMode = WebMode;
					customProp.PropertiesChanged += new EventHandler(this.OnPropertiesChanged);
				}
				return customProp;
			}
			set
			{
				customProp = value;
			}
		}
	
		/// <summary>
		/// Line Chart Properties represent Line chart style.
		/// </summary>
		[
		DesignerSerializationVisibility(DesignerSerializationVisibility.Content),
		PersistenceMode(PersistenceMode.InnerProperty),
		ChartBrowsableProperties(true),
		NotifyParentPropertyAttribute(true)
		]
		public virtual LineProperties LineProperties
		{
			get
			{
				if(lineChartProp == null)
				{
					// Same lazy creation and hook as CustomProperties; no SeriesColor is assigned
					// for this set.
					lineChartProp = new LineProperties();
					lineChartProp.WebMode = WebMode;
					lineChartProp.PropertiesChanged += new EventHandler(this.OnPropertiesChanged);
				}
				return lineChartProp;
			}
			set
			{
				lineChartProp = value;
			}
		}

		/// <summary>
		/// Candle Stick Properties are an opening [Dynamic Property Configuration], represent candle stick chart properties.
		/// </summary>
		[
		DesignerSerializationVisibility(DesignerSerializationVisibility.Content),
		PersistenceMode(PersistenceMode.InnerProperty),
		ChartBrowsableProperties(true),
		NotifyParentPropertyAttribute(true)
		]
		public virtual CandleStickProperties CandleStickProperties
		{
			get
			{
				if(candleChartProp == null)
				{
					// Same lazy creation and hook as CustomProperties; no SeriesColor is assigned
					// for this set.
					candleChartProp = new CandleStickProperties();
					candleChartProp.WebMode = WebMode;
					candleChartProp.PropertiesChanged += new EventHandler(this.OnPropertiesChanged);
				}
				return candleChartProp;
			}
			set
			{
				candleChartProp = value;
			}
		}
		
		/// <summary>
		/// Area Chart Properties represent Area chart style.
		/// </summary>
		[
		DesignerSerializationVisibility(DesignerSerializationVisibility.Content),
		PersistenceMode(PersistenceMode.InnerProperty),
		ChartBrowsableProperties(true),
		NotifyParentPropertyAttribute(true)
		]
		public virtual AreaProperties AreaProperties
		{
			get
			{
				if(areaChartProp == null)
				{
					areaChartProp = new AreaProperties();
					areaChartProp.WebMode = WebMode;
					// SeriesColor is assigned from ColorPalette.Palettes only at creation, so the
					// palette in effect at the first read is what this set receives from here.
					areaChartProp.SeriesColor = this.ColorPalette.Palettes;
					areaChartProp.PropertiesChanged += new EventHandler(this.OnPropertiesChanged);
				}
				return areaChartProp;
			}
			set
			{
				areaChartProp = value;
			}
		}

		/// <summary>
		/// Pie Chart Properties represent Pie chart style.
		/// </summary>
		[
		DesignerSerializationVisibility(DesignerSerializationVisibility.Content),
		PersistenceMode(PersistenceMode.InnerProperty),
		ChartBrowsableProperties(true),
		NotifyParentPropertyAttribute(true)
		]
		public virtual PieProperties PieProperties
		{
			get
			{
				if(pieChartProp == null)
				{
					pieChartProp = new PieProperties();
					// Same creation steps as AreaProperties, including the one-time SeriesColor
					// assignment from the palette.
					pieChartProp.SeriesColor = this.ColorPalette.Palettes;
					pieChartProp.WebMode = WebMode;
					pieChartProp.PropertiesChanged += new EventHandler(this.OnPropertiesChanged);
				}
				return pieChartProp;
			}
			set
			{
				pieChartProp = value;
			}
		}

		/// <summary>
		/// Doughnut Chart Properties represent Doughnut chart style.
		/// </summary>
		[
		DesignerSerializationVisibility(DesignerSerializationVisibility.Content),
		PersistenceMode(PersistenceMode.InnerProperty),
		ChartBrowsableProperties(true),
		NotifyParentPropertyAttribute(true)
		]
		public virtual DoughnutProperties DoughnutProperties
		{
			get
			{
				if(doughnutChartProp == null)
				{
					doughnutChartProp = new DoughnutProperties();
					doughnutChartProp.WebMode = WebMode;
					// Same creation steps as AreaProperties, including the one-time SeriesColor
					// assignment from the palette.
					doughnutChartProp.SeriesColor = this.ColorPalette.Palettes;
					doughnutChartProp.PropertiesChanged += new EventHandler(this.OnPropertiesChanged);
				}
				return doughnutChartProp;
			}
			set
			{
				doughnutChartProp = value;
			}
		}

		/// <summary>
		/// Bar Chart Properties represent bar and stacked bar chart style.
		/// </summary>
		[
		DesignerSerializationVisibility(DesignerSerializationVisibility.Content),
		PersistenceMode(PersistenceMode.InnerProperty),
		ChartBrowsableProperties(true),
		NotifyParentPropertyAttribute(true)
		]
		public virtual BarProperties BarProperties
		{
			get
			{
				if(barChartProp == null)
				{
					barChartProp = new BarProperties();
					barChartProp.WebMode = WebMode;
					// Same creation steps as AreaProperties, including the one-time SeriesColor
					// assignment from the palette.
					barChartProp.SeriesColor = this.ColorPalette.Palettes;
					barChartProp.PropertiesChanged += new EventHandler(this.OnPropertiesChanged);
				}
				return barChartProp;
			}
			set
			{
				barChartProp = value;
			}
		}

		/// <summary>
		/// Bubble Chart Properties represent Bubble chart style.
		/// </summary>
		[
		DesignerSerializationVisibility(DesignerSerializationVisibility.Content),
		PersistenceMode(PersistenceMode.InnerProperty),
		ChartBrowsableProperties(true),
		NotifyParentPropertyAttribute(true)
		]
		public virtual BubbleProperties BubbleProperties
		{
			get
			{
				if(bubbleChartProp == null)
				{
					bubbleChartProp = new BubbleProperties();
					bubbleChartProp.WebMode = WebMode;
					// Same lazy creation and hook as CustomProperties; no SeriesColor is assigned
					// for this set.
					bubbleChartProp.PropertiesChanged += new EventHandler(this.OnPropertiesChanged);
				}
				return bubbleChartProp;
			}
			set
			{
				bubbleChartProp = value;
			}
		}

		/// <summary>
		/// Scatter Chart Properties represent Scatter chart style.
		/// </summary>
		[
		DesignerSerializationVisibility(DesignerSerializationVisibility.Content),
		PersistenceMode(PersistenceMode.InnerProperty),
		ChartBrowsableProperties(true),
		NotifyParentPropertyAttribute(true)
		]
		public virtual ScatterProperties ScatterProperties
		{
			get
			{
				if(scatterPlotChartProp == null)
				{
					scatterPlotChartProp = new ScatterProperties();
					scatterPlotChartProp.WebMode = WebMode;
					// Same creation steps as AreaProperties, including the one-time SeriesColor
					// assignment from the palette.
					scatterPlotChartProp.SeriesColor = this.ColorPalette.Palettes;
					scatterPlotChartProp.PropertiesChanged += new EventHandler(this.OnPropertiesChanged);
				}
				return scatterPlotChartProp;
			}
			set
			{
				scatterPlotChartProp = value;
			}
		}

		/// <summary>
		/// HighClowOpenCLose Chart Properties represent Hight/Low/Open/Close chart style.
		/// </summary>
		[
		DesignerSerializationVisibility(DesignerSerializationVisibility.Content),
		PersistenceMode(PersistenceMode.InnerProperty),
		ChartBrowsableProperties(true),
		NotifyParentPropertyAttribute(true)
		]
		public virtual HightLowOpenCloseProperties HightLowOpenCloseProperties
		{
			get
			{
				if(hightLowOpenCloseChartProp == null)
				{
					hightLowOpenCloseChartProp = new HightLowOpenCloseProperties();
					// Same lazy creation and hook as CustomProperties; no SeriesColor is assigned
					// for this set.
					hightLowOpenCloseChartProp.WebMode = WebMode;
					hightLowOpenCloseChartProp.PropertiesChanged += new EventHandler(this.OnPropertiesChanged);
				}
				return hightLowOpenCloseChartProp;
			}
			set
			{
				hightLowOpenCloseChartProp = value;
			}
		}

		/// <summary>
		/// Any change reported by the series collection becomes a StyleChanged from this style.
		/// </summary>
		private void Series_StyleChanged(object sender, EventArgs e)
		{
			OnStyleChanged();
		}

		private void Series_SeriesChanged(object sender, EventArgs e)
		{
			// The collection's EventArgs is passed on, but OnSeriesChanged raises SeriesChanged
			// with EventArgs.Empty and this style as sender.
			OnSeriesChanged(e);
		}

		private void EmptyDataPoint_StyleChanged(object sender, EventArgs e)
		{
			OnStyleChanged();
		}

		/// <summary>
		/// Attaches the same handlers that the MarkerProperties, Wall, Focus and DataPointLabel
		/// setters attach. It is needed only for objects stored straight into those fields, and all
		/// four must be non-null. It detaches nothing first, so running it on objects already
		/// hooked by a setter adds the handler a second time.
		/// </summary>
		protected void BindingStyle()
		{
			markerProperties.PropertiesChanged += new EventHandler(this.MarkerProp_Changed);
			wall.ValueChanged += new EventHandler(this.Wall_ValueChanged);			
			focus.ValueChanged += new EventHandler(this.ChartStyle_FocusValueChanged);
			datapointStyle.ValueChanged += new EventHandler(this.ChartStyle_DataPointChanged);
		}

		protected virtual void ChartStyle_DataPointChanged(object sender, EventArgs e)
		{
			OnStyleChanged();
		}

		private void ChartStyle_FocusValueChanged(object sender, EventArgs e)
		{
			OnStyleChanged();
		}
	
		protected virtual void MarkerProp_Changed(object sender, EventArgs e)
		{
			OnStyleChanged();
		}


		protected virtual void Wall_ValueChanged(object sender, EventArgs e)
		{
			OnStyleChanged();
		}

		protected virtual void OnPropertiesChanged(object sender, EventArgs e)
		{
			OnStyleChanged();
		}

		/// <summary>
		/// Common sink for the change handlers and setters above. It raises the base StyleChanged
		/// event with this style as sender, and does nothing when no handler is attached.
		/// </summary>
		internal void OnStyleChanged()
		{
			if(base.StyleChanged != null)
			{
				base.StyleChanged(this, EventArgs.Empty);
			}
		}

		protected virtual void OnPlotChanged()
		{
			// Writes a debug log entry before raising PlotChanged.
			MDebug.Log("(ChartStyle) OnPlotChanged");
			if(PlotChanged != null)
			{
				PlotChanged(this, EventArgs.Empty);
			}
		}

		protected virtual void OnSeriesChanged(EventArgs e)
		{
			if(SeriesChanged != null)
			{
				SeriesChanged(this, EventArgs.Empty);
			}
		}

		/// <summary>
		/// Designer serialization convention: MarkerProperties is persisted only while Marker is
		/// true.
		/// </summary>
		protected bool ShouldSerializeMarkerProperties()
		{
			return showMarker;
		}

		/// <summary>
		/// Designer serialization convention: Depth is persisted only in View3D, which matches when
		/// its getter reports a real value.
		/// </summary>
		protected bool ShouldSerializeDepth()
		{
			return view == ChartViews.View3D;
		}

		#region IStyleSerializer Members
		/// <summary>
		/// Inherited from IStyleSerializer interface, generate XML style
		/// </summary>		
		/// <returns>returns Xml node</returns>
		public virtual System.Collections.IDictionary GenerateXmlStyle()
		{
			// Builds a flat key-to-value table rather than XML. Values are booleans, ints, a
			// float, a System.Type, an HTML color string and nested dictionaries. Each key is
			// added once, so Hashtable.Add never meets a duplicate here. Depth is written through
			// its getter, so outside View3D both depth entries are 0.
			System.Collections.Hashtable	list	= new System.Collections.Hashtable();


			list.Add("Name",	"ChartStyle");
			list.Add("Type",	this.GetType());


			list.Add("Axis",				this.Axis);
			list.Add("Depth-Width",			Depth.Width);
			list.Add("Depth-Height",		Depth.Height);
			// ColorTranslator.ToHtml gives the string form that RetrieveXmlStyle later turns back
			// with ColorTranslator.FromHtml.
			list.Add("ForeColor",			ColorTranslator.ToHtml(ForeColor));
			list.Add("Grid",				this.Grid); 
			list.Add("Marker",				Marker);
			list.Add("OutLineSameColor",	OutLineSameColor); 
			list.Add("ShowWall",			ShowWall); 
			list.Add("Spanning-X",			Spanning.X); 
			list.Add("Spanning-Y",			Spanning.Y); 
			list.Add("Spanning-Width",		Spanning.Width); 
			list.Add("Spanning-Height",		Spanning.Height); 
			list.Add("Wall-Left",			Wall.Left); 
			list.Add("Wall-Right",			Wall.Right); 
			list.Add("Wall-Bottom",			Wall.Bottom); 
			list.Add("Wall-Top",			Wall.Top); 
			list.Add("Wall-Back",			Wall.Back); 
			list.Add("WallWidth",			WallWidth); 
			list.Add("ZeroAxis",			ZeroAxis);

			// Marker settings are always included, whatever the chart type or Marker flag.
			list.Add("MarkerProperties",	MarkerProperties.GenerateXmlStyle());


			//Each chart specified styles were added
			switch(chartType)
			{
				// Exactly one property set is added when the chart type is listed, and reading it
				// through its lazy getter creates it if needed. Example: VerticalStackedBar100
				// adds only "BarProperties". Bar and any other unlisted type add no property set.
				case ChartTypes.Area:
				case ChartTypes.StackedArea100:		list.Add("AreaProperties",	AreaProperties.GenerateXmlStyle());	
													break;

				case ChartTypes.Bubble:
				case ChartTypes.BubbleWithX:		list.Add("BubbleProperties",	BubbleProperties.GenerateXmlStyle());	
													break;

				case ChartTypes.HorizontalBar:
				case ChartTypes.HorizontalStackedBar100:
				case ChartTypes.VerticalBar:
				case ChartTypes.VerticalStackedBar100:		list.Add("BarProperties", BarProperties.GenerateXmlStyle());
															break;			

				case ChartTypes.Line:						list.Add("LineProperties", LineProperties.GenerateXmlStyle());
															break;

				case ChartTypes.Doughnut:					list.Add("DoughnutProperties", DoughnutProperties.GenerateXmlStyle());
															break;

				case ChartTypes.CandleStick:				list.Add("CandleStickProperties", CandleStickProperties.GenerateXmlStyle());
															break;

				case ChartTypes.HighLowOpenClose:			list.Add("HightLowOpenCloseProperties", HightLowOpenCloseProperties.GenerateXmlStyle());
															break;

				case ChartTypes.Pie:						list.Add("PieProperties", PieProperties.GenerateXmlStyle());
															break;

				case ChartTypes.Scatter:					list.Add("ScatterProperties", ScatterProperties.GenerateXmlStyle());
															break;
			}

			return list;
		}

		/// <summary>
		/// Inherited from IStyleSerializer interface, retrieve XML style
		/// </summary>
		/// <param name="xmlDoc">DOM base xml node</param>
		/// <returns>whether succeed as true</returns>
		public virtual bool RetrieveXmlStyle(XmlNode xmlDoc)
		{
			try
			{
				// Each value comes from the child element of that name, using the XmlNode indexer,
				// which yields null when the element is absent. A missing element throws a
				// NullReferenceException and bad text throws a FormatException. Both are caught
				// and return false, and values assigned before the failure stay applied. View and
				// ChartType are not read here, so both must be set before calling.
				this.Axis			= Boolean.Parse(((XmlNode)xmlDoc["Axis"]).InnerXml);
				int width			= Int32.Parse(((XmlNode)xmlDoc["Depth-Width"]).InnerXml);
				int height			= Int32.Parse(((XmlNode)xmlDoc["Depth-Height"]).InnerXml);

				// Goes through the Depth setter, so it only takes effect if this style is already
				// View3D. Example: stored 12 by 8 under View2D is dropped while the method still
				// returns true.
				Depth				= new Size(width, height);

				ForeColor			= ColorTranslator.FromHtml(((XmlNode)xmlDoc["ForeColor"]).InnerXml);
				this.Grid			= Boolean.Parse(((XmlNode)xmlDoc["Grid"]).InnerXml); 
				Marker				= Boolean.Parse(((XmlNode)xmlDoc["Marker"]).InnerXml);
				OutLineSameColor	= Boolean.Parse(((XmlNode)xmlDoc["OutLineSameColor"]).InnerXml);
				ShowWall			= Boolean.Parse(((XmlNode)xmlDoc["ShowWall"]).InnerXml);

				int sx				=  Int32.Parse(((XmlNode)xmlDoc["Spanning-X"]).InnerXml);
				int sy				=  Int32.Parse(((XmlNode)xmlDoc["Spanning-Y"]).InnerXml);
				int sw				=  Int32.Parse(((XmlNode)xmlDoc["Spanning-Width"]).InnerXml);
				int sh				=  Int32.Parse(((XmlNode)xmlDoc["Spanning-Height"]).InnerXml); 

				// Passed through the Spanning range check. An out-of-range stored rectangle, for
				// instance Width 120, is silently ignored and the previous spanning kept.
				Spanning			= new Rectangle(sx, sy, sw, sh);

				// Wall must be non-null; the five flags are written onto the existing WallStyle,
				// each through its own setter.
				Wall.Left			= Boolean.Parse(((XmlNode)xmlDoc["Wall-Left"]).InnerXml);
				Wall.Right			= Boolean.Parse(((XmlNode)xmlDoc["Wall-Right"]).InnerXml);
				Wall.Bottom			= Boolean.Parse(((XmlNode)xmlDoc["Wall-Bottom"]).InnerXml);
				Wall.Top			= Boolean.Parse(((XmlNode)xmlDoc["Wall-Top"]).InnerXml);
				Wall.Back			= Boolean.Parse(((XmlNode)xmlDoc["Wall-Back"]).InnerXml);
				// WallWidth is parsed as a float, matching the stored value.
				WallWidth			= Single.Parse(((XmlNode)xmlDoc["WallWidth"]).InnerXml);
				ZeroAxis			= Boolean.Parse(((XmlNode)xmlDoc["ZeroAxis"]).InnerXml);			

				// Uses the chart type already set on this style, mirroring GenerateXmlStyle's
				// cases. The nested RetrieveXmlStyle result is not checked, so a failure inside a
				// property set does not turn this method's result to false.
				switch(chartType)
				{
					case ChartTypes.Area:
					case ChartTypes.StackedArea100:					AreaProperties.RetrieveXmlStyle(SerializeUtils.QueryXml(xmlDoc, AreaProperties));	
																	break;

					case ChartTypes.Bubble:
					case ChartTypes.BubbleWithX:					BubbleProperties.RetrieveXmlStyle(SerializeUtils.QueryXml(xmlDoc, BubbleProperties));
																	break;

					case ChartTypes.HorizontalBar:
					case ChartTypes.HorizontalStackedBar100:
					case ChartTypes.VerticalBar:
					case ChartTypes.VerticalStackedBar100:			BarProperties.RetrieveXmlStyle(SerializeUtils.QueryXml(xmlDoc, BarProperties));
																	break;			

					case ChartTypes.Line:							LineProperties.RetrieveXmlStyle(SerializeUtils.QueryXml(xmlDoc, LineProperties));
																	break;

					case ChartTypes.Doughnut:						DoughnutProperties.RetrieveXmlStyle(SerializeUtils.QueryXml(xmlDoc, DoughnutProperties));
																	break;

					case ChartTypes.CandleStick:					CandleStickProperties.RetrieveXmlStyle(SerializeUtils.QueryXml(xmlDoc, CandleStickProperties));
																	break;

					case ChartTypes.HighLowOpenClose:				HightLowOpenCloseProperties.RetrieveXmlStyle(SerializeUtils.QueryXml(xmlDoc, HightLowOpenCloseProperties));
																	break;

					case ChartTypes.Pie:							PieProperties.RetrieveXmlStyle(SerializeUtils.QueryXml(xmlDoc, PieProperties));
																	break;

					case ChartTypes.Scatter:						ScatterProperties.RetrieveXmlStyle(SerializeUtils.QueryXml(xmlDoc, ScatterProperties));
																	break;
				}
				// Reached only when every parse and assignment above completed without throwing.
				return true;
			}catch{
				return false;
			}
		}

		string			name;
		/// <summary>
		/// The name used for Xml usage
		/// </summary>
		[
		Browsable(false),
		DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)
		]
		public string XmlName
		{
			get{
					return name;
				}
			set{
					name = value;
				}
		}

		object[]			ignoreNode;
		/// <summary>
		/// Ignore Nodes when retrieveXmlStyle
		/// </summary>
		[
		Browsable(false),
		DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)
		]
		public object[]	IgnoreNode
		{
			get{
				return ignoreNode;
				}
			set{
					ignoreNode = value;
				}
		}
		#endregion
	}
}
