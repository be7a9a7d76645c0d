/*
 * Provides an abstract Windows Forms chart control; derived chart types supply the drawing through
 * Render, RenderView3D and Render3D, and the data mapping through MapData. Data enters through
 * ChartData, ChartDataLayout or BindData and is filtered by PreData. Empty data is replaced with
 * demo data, after which the current and original data ranges, labels and axis bounds are computed
 * and the Plot is rebuilt for the current view. OnPaint, Draw and ExportImage draw in one order:
 * layout through DrawableArea, viewport update, Pre_Layout, background, PaintChart and
 * Post_Layout. Axis, scrollbar, guide line, style and 3D-view events are wired by BindAllEvent and
 * end either in OnRendering, which raises ChartRendering, or in DataRangeManager, which pushes
 * CurrentDataRange into the Plot. Mouse and key handlers drive scrollbars, guide-line focus, hit
 * testing and tooltips, whose regions the Render overrides register through UpdateToolTip during
 * each paint.
 */
using System;

using System.Collections;
using System.Drawing;
using System.Drawing.Text;
using System.Drawing.Drawing2D;
using System.Drawing.Imaging;
using System.Windows.Forms;
using System.ComponentModel;
using System.IO;

using Valdezo.Glib.Axis;
using Valdezo.Glib.Drawing;
using Valdezo.Data.DataSet;
using Valdezo.Glib.Styles;
using Valdezo.Glib.Drawing.Drawing2D;
using Valdezo.Glib.Drawing.Drawing3D;
using Valdezo.Elements;
using Valdezo.Elements.Markers;
using Valdezo.Elements.Legend;
using Valdezo.Elements.ToolTip;
using ToolTip = Valdezo.Elements.ToolTip.ToolTip;
using Valdezo.Elements.Background;
using Valdezo.Elements.GuideLine;
using Valdezo.Elements.Navigator;
using Valdezo.Utils.HitTest;
using Valdezo.Charts.Line;
using Valdezo.Advanced;
using Valdezo.Utils.Debug;
using Valdezo.Glib.Container;

namespace Valdezo.Charts
{
	/// <summary>
	/// Base chart component for implementaing any kind of charts.
	/// </summary>
	[DesignTimeVisible(false)]
	[ToolboxItem(false)]
	public abstract partial class BaseChart : System.Windows.Forms.Control,IElement,IDrawable
	{
		#region Private Fields

		/// <summary>
		/// Created in InitializeComponent and disposed in Dispose when disposing is true; the null
		/// check there covers the case where InitializeComponent never ran.
		/// </summary>
		private System.ComponentModel.Container components;
		
		/// <summary>
		/// The data used to render the chart.
		/// </summary>
		protected Valdezo.Data.DataSet.ValdezoDataSet chartData;
        
		/// <summary>
		/// The Layout used to read the chart's data if necessary.
		/// </summary>
		protected Valdezo.Data.DataSet.ValdezoDataLayout chartDataLayout;

		/// <summary>
		/// Back SeriesCount and CategoryCount. InitializeData fills them from the filtered data's
		/// column and row counts only while both are still zero, so a later binding keeps the first
		/// counts unless a derived class resets them.
		/// </summary>
		private int _seriesCount = 0;
		private int _valueCount = 0;

		/// <summary>
		/// Built lazily by InitializePlot through the Plot getter. Both BindData overloads set it
		/// to null so the next InitializePlot builds a Graphics3D or Graphics2D that matches the
		/// view chosen at that moment.
		/// </summary>
		private Plot plot;
		/// <summary>
		/// Passed as the length argument to every Real3D view transform built here, in
		/// InitializePlot, BaseChart_PlotChanged and Real3DTransformChanged.
		/// </summary>
		private System.Drawing.Size real3DLength;

		/// <summary>
		/// Mirrors tooltip.Active; the SupportsToolTips setter writes both together.
		/// </summary>
		private bool supportsToolTips;

		/// <summary>
		/// Stored through the DemoDataType property; InitializeComponent sets it to Normal.
		/// </summary>
		private DemoDataType demoDataType;
		/// <summary>
		/// True when the last InitializeData or BindData found no usable data. Together with
		/// m_bRuntimeDemoData false it makes both Draw overloads paint the no-data text and makes
		/// DoLayout return early; with m_bRuntimeDemoData true the demo data is drawn like real
		/// data.
		/// </summary>
		private bool		bDemoData = false;
		private bool		m_bRuntimeDemoData = true;

		/// <summary>
		/// Text painted by DrawNoData; the NoDataInputText setter ignores null, so this is never
		/// null.
		/// </summary>
		private string		m_sNoDataText = "No Data Input";

		/// <summary>
		/// The visible data window: X and Width span the horizontal axis, Y and Height the vertical
		/// one. DataRangeManager pushes it into Plot.WorldBound, and axis bound events and the
		/// Horizontal/Vertical Min/Max properties change it.
		/// </summary>
		private RectangleF currentDataRange;
		/// <summary>
		/// The range computed by InitializeData when data is bound; focus reset, scrollbar limits,
		/// scrollbar reset and PreAxis2D all return the axes to it.
		/// </summary>
		private RectangleF originalDataRange;

		/// <summary>
		/// Holds the rotation angles, depth and camera used to build the Real3D transform; its
		/// ValueChanged event rebuilds the transform through Real3DTransformChanged.
		/// </summary>
		private Real3DView real3DView;
		/// <summary>
		/// Z extent for Real3D: X holds the minimum and Y the maximum, as passed to SetWorld3DBound
		/// in DataRangeManager.
		/// </summary>
		private PointF currentZDataRange;
		private PointF originalZDataRange;

		/// <summary>
		/// Passed to PreAxis2D when the view switches from a Graphics3D plot back to a 2D one; the
		/// base PreAxis2D does not read it.
		/// </summary>
		private RectangleF oldOrigin2DBound;

		/// <summary>
		/// Passed to XYZAxis.DrawXYZAllElement when the Real3D axes, walls and grid are drawn.
		/// </summary>
		private float wall3DTick;
		/// <summary>
		/// Both flags are true between BeginInit and EndInit. While init is set OnResize skips
		/// layout, and while initState is set the key handlers return at once.
		/// </summary>
		private bool init;
		private bool initState;

		/// <summary>
		/// Applied to every Graphics before painting, exporting and measuring axis text.
		/// </summary>
		private System.Drawing.Text.TextRenderingHint chartTextSmoothing;

		/// <summary>
		/// Applied to every Graphics before painting, exporting and measuring axis shapes.
		/// </summary>
		private System.Drawing.Drawing2D.SmoothingMode chartSmoothing;

		/// <summary>
		/// Readonly, so only a constructor can set it. When true, OnPaint renders into an
		/// off-screen bitmap first, and only that path can apply the gray-scale palette.
		/// </summary>
		private readonly bool doublebuffer; 

		/// <summary>
		/// When true, DrawEvaluationText overlays a notice on top of the finished chart in OnPaint
		/// and Draw; UnEvaluation clears it.
		/// </summary>
		internal bool showEvaluationText;
		
		/// <summary>
		/// When true, PaintChart finishes by overlaying the data ranges, series counts, plot
		/// description and tooltip counts.
		/// </summary>
		private Boolean debugMode;

		/// <summary>
		/// Filled by InitializeLabel from the filtered data. RowsLabel and ColumnsLabel return
		/// empty arrays while these are null, but CheckLabelType reads the fields directly and
		/// needs them filled.
		/// </summary>
		private string[] seriesLabels;
		private string[] categoriesLabels;

		/// <summary>
		/// Created lazily by the DataPointLabel property. PaintChart clears it before each render,
		/// AddDataPoint fills it, and the UpdateToolTip overloads look points up in it by column
		/// and row.
		/// </summary>
		protected IDataPointLabel datapointLabel;

		/// <summary>
		/// Created in InitializeComponent; BaseChart_GuidLineStyleChanged replaces it with the
		/// object that raised the event.
		/// </summary>
		protected GuideLine guideLine;
		/// <summary>
		/// The three main axes are created in InitializeComponent, so BindAllEvent and any layout
		/// must run after it. additionalAxis stays null until the AdditionalAxis getter first runs,
		/// which is why layout and drawing check the field before using the property.
		/// </summary>
		private XYAxis xAxis;
		private XYAxis yAxis;
		private XYZAxis zAxis;
		private AxisCollection additionalAxis;

		/// <summary>
		/// Set to the client rectangle and then shrunk by DoLayout on every read of DrawableArea;
		/// InternalDrawableArea returns the last result without laying out again.
		/// </summary>
		private RectangleF drawableArea;

		/// <summary>
		/// The four margin rectangles are only cleared by ClearSpace and painted by DrawLevelSpace;
		/// nothing here computes them.
		/// </summary>
		private RectangleF topSpace;
		private RectangleF bottomSpace;
		private RectangleF leftSpace;
		private RectangleF rightSpace;

		/// <summary>
		/// When true outside Real3D, PaintChart renders the series inside a graphics container
		/// clipped to GetClipArea instead of relying on the plot's own clipping.
		/// </summary>
		private bool clipChartArea;
		/// <summary>
		/// Chooses how the two-argument Draw handles an exception: false paints the message onto
		/// the graphics, true raises UnhandledException instead.
		/// </summary>
		private bool throwRenderException;

		#region ToolTips
		/// <summary>
		/// Created in InitializeToolTip. After each paint UpdateToolTip refills it from
		/// chartHitTest, and the mouse handlers forward events to it; those handlers dereference it
		/// without a null check.
		/// </summary>
		private ToolTip tooltip;
		private ArrayList toolTipObjects;
		#endregion

		/// <summary>
		/// Hit regions registered by the UpdateToolTip overloads while the series render.
		/// PaintChart clears it first, and HitTest scans it to raise DataPointClicked.
		/// </summary>
		private HitTest chartHitTest;
		private Point startRotatedCenter;

		/// <summary>
		/// mouseState goes back to Normal on mouse up, and the tooltip reacts to mouse input only
		/// while it is Normal. keyState becomes Hold when the configured Real3D key is pressed and
		/// Normal on key up.
		/// </summary>
		private MouseState mouseState;
		private KeyState keyState;

		/// <summary>
		/// Readonly. When true, the guide line, scrollbars and mouse interaction are skipped, and
		/// DoLayout syncs plot inversion from the axis styles on each layout.
		/// </summary>
		protected readonly bool WebMode;
		private Navigator navigator;

		/// <summary>
		/// WriteLog forwards to MDebug.Log only when this is true; it starts as false.
		/// </summary>
		private Boolean outLog = false;

		/// <summary>
		/// Backs Style. BaseChartStyle casts it to ChartStyle, so most of the class needs a
		/// ChartStyle assigned before binding or drawing.
		/// </summary>
		private Valdezo.Glib.Styles.ElementStyle elementStyle;
		#endregion

		#region Event Definition
		/// <summary>
		/// Event to be triggered when user set the Style.StyleChanged event.
		/// </summary>
		public event EventHandler ElementStyleChanged;

		/// <summary>
		/// Event to be triggered when LegenStyleChanged event is changed.
		/// </summary>
		public event EventHandler LegendStyleChanged;

		/// <summary>
		/// Event to be triggered when DataRange event is changed.
		/// </summary>
		public event EventHandler DataRangeChanged;

		/// <summary>
		/// Even to be called when Legend Request Data.
		/// </summary>
		public event LegendRequestEventHandler PrimaryLegendRequestData;

		/// <summary>
		/// Even to be called when Legend Request Data.
		/// </summary>
		public event LegendRequestEventHandler SecondaryLegendRequestData;
		
		/// <summary>
		/// Event to be cllaed when User click on Datapoint.
		/// </summary>
		[Category("Chart Behavior")]
		public event HitTestEventHandler DataPointClicked;

		/// <summary>
		/// Raised by OnChartViewChanged at the end of BaseChart_PlotChanged, after the plot has
		/// been rebuilt for the new view.
		/// </summary>
		public event ChartViewEventHandler ChartViewChanged;

		/// <summary>
		/// Raised by OnRendering. Most property setters and event handlers here request a redraw
		/// only by raising this event rather than invalidating the control, so redraws depend on a
		/// subscriber.
		/// </summary>
		internal event System.EventHandler ChartRendering;
		
 		/// <summary>
		/// Occurs when the UnhandledException occurs.
		/// </summary>
		[Description("Occurs when the UnhandledException occurs.")]
		public event System.UnhandledExceptionEventHandler UnhandledException;

		#endregion Event Definition

		#region Abstract Members
		/// <summary>
		/// Called by PaintChart when the view is not View3D and the plot is exactly a Graphics2D.
		/// Implementations can register data points through AddDataPoint and hit regions through
		/// UpdateToolTip, which PaintChart turns into labels and tooltips afterwards.
		/// </summary>
		protected abstract void Render(System.Drawing.Graphics g, Plot plot);

		/// <summary>
		/// Called by PaintChart when the view is View3D and the plot is exactly a Graphics2D; the
		/// depth effect comes from BaseChartStyle.Depth rather than a 3D transform.
		/// </summary>
		protected abstract void RenderView3D(System.Drawing.Graphics g, Plot plot);

		/// <summary>
		/// Called by PaintChart only when the view is Real3D and the plot is exactly a Graphics3D.
		/// </summary>
		protected abstract void Render3D(System.Drawing.Graphics g, Plot plot);

		/// <summary>
		/// Receives the output of PreData: the dataset itself, or a ValdezoDataFilter over it when
		/// a layout is set. The parameterless MapData wraps this call and falls back to demo data
		/// if it throws.
		/// </summary>
		protected abstract void MapData(IValdezoData data);
		#endregion Abstract Members

		#region Constructor
		/// <summary>
		/// Chains to the constructor that takes a bool, so all construction happens there.
		/// </summary>
		protected BaseChart() : this(true) 
		{
			WriteLog( " ( BaseChart ) OnConstructor ");
		}

		/// <summary>
		/// Sets the default size, smoothing, axes, 3D view and guide line. BindAllEvent subscribes
		/// to the axes, view and guide line created here, so this must run before it. Going through
		/// the TextSmoothing setter also invalidates the control, because the field still holds its
		/// default value.
		/// </summary>
		private void InitializeComponent()
		{ 
			WriteLog( " ( BaseChart ) InitializeComponent ");
			this.Name = "BaseChart";
			this.Location = new System.Drawing.Point(0, 0);
			this.Size = new System.Drawing.Size(450, 350);
			this.components = new System.ComponentModel.Container();

			chartSmoothing = SmoothingMode.AntiAlias;
			TextSmoothing = TextRenderingHint.AntiAlias;

			xAxis = new XYAxis("X Axis",AxisTypes.Horizontal);
			yAxis = new XYAxis("Y Axis",AxisTypes.Vertical);
			zAxis = new XYZAxis("Z Axis");

			real3DView = new Real3DView();

			this.demoDataType = Valdezo.Data.DataSet.DemoDataType.Normal;
			this.m_bRuntimeDemoData = true;
			
			m_sNoDataText = "No Data Input";

			guideLine = new GuideLine();
		}

		/// <summary>
		/// Labels are refreshed only for chart types that have axes. Outside Real3D the plot's
		/// world bound is set to CurrentDataRange, and the viewport is recomputed only when that
		/// bound actually changed. Reading Plot here creates the plot if none exists.
		/// </summary>
		protected void PostInitializeComponent()
		{
			WriteLog( " (BaseChart) PostInitializeComponent");
			SuspendLayout();

			if(isNotIgnorChartType(BaseChartStyle.ChartType))
				UpdateAxisLabel();

			if(!IsReal3D())
			{
				if(!Plot.WorldBound.Equals(CurrentDataRange) )
				{
					Plot.WorldBound = CurrentDataRange;
					UpdateViewport();
				}
			}

			ResumeLayout( true );
		}

		/// <summary>
		/// Routes axis invalidation to the style-changed handler, axis bound changes to the data
		/// range logic, position changes to plot inversion, and scrollbar value, visibility and
		/// reset to the scrolling handlers. Each call adds the handlers again, and += does not
		/// check for duplicates, so a second call would make every handler run twice.
		/// </summary>
		private void BindingAxis()
		{
			WriteLog( " ( BaseChart ) BindingAxis ");
			xAxis.Invalidated += new EventHandler(XAxisInvalidated);
			yAxis.Invalidated += new EventHandler(YAxisInvalidated);
			zAxis.Invalidated += new EventHandler(ZAxisInvalidated);
			xAxis.AxisDataBoundChanged += new AxisDataBoundEventHandler(XYZAxis_DataBoundChanged);
			yAxis.AxisDataBoundChanged += new AxisDataBoundEventHandler(XYZAxis_DataBoundChanged);
			zAxis.AxisDataBoundChanged += new AxisDataBoundEventHandler(XYZAxis_DataBoundChanged);
			xAxis.PositionChanged += new EventHandler(BaseChart_X_PositionChanged);
			yAxis.PositionChanged += new EventHandler(BaseChart_Y_PositionChanged);
			
			//ScrollBar
			XAxisStyle.ScrollBar.ValueChanged += new EventHandler(BaseChart_X_ScrollBarValueChanged);
			YAxisStyle.ScrollBar.ValueChanged += new EventHandler(BaseChart_Y_ScrollBarValueChanged);
				
			//Visible
			XAxisStyle.ScrollBar.VisibleChanged +=new EventHandler(BaseChart_X_ScrollBarVisibleChanged);
			YAxisStyle.ScrollBar.VisibleChanged +=new EventHandler(BaseChart_Y_ScrollBarVisibleChanged);	

			//Reset
			XAxisStyle.ScrollBar.ResetChanged +=new EventHandler(BaseChart_X_ScrollBarResetChanged);
			YAxisStyle.ScrollBar.ResetChanged +=new EventHandler(BaseChart_Y_ScrollBarResetChanged);
		}

		/// <summary>
		/// Guide-line style changes cause a redraw, focus changes set scrollbar focus on the axes,
		/// and a reset returns both axes to the original range.
		/// </summary>
		private void BindingGuidLine()
		{
			guideLine.StyleChanged += new EventHandler(BaseChart_GuidLineStyleChanged);

			guideLine.FocusChanged += new GuideLineEventHandler(BaseChart_GuideLineFocusChanged);
			guideLine.ResetChanged +=new EventHandler(BaseChart_GuideLineResetChanged);
		}

		/// <summary>
		/// Requires Style to be a ChartStyle with its palette already set, and real3DView to exist.
		/// Palette and style changes refresh the legend and redraw, plot changes rebuild the plot
		/// for the new view, and 3D view changes rebuild the Real3D transform.
		/// </summary>
		public virtual void BindingStyle()
		{
			WriteLog( " ( BaseChart ) BindingStyle ");
			Style.PaletteChanged += new EventHandler(BaseChart_PaletteChanged);
			Style.ColorPalette.ValueChanged +=new EventHandler(BaseChart_PaletteValueChanged);
			Style.StyleChanged +=new EventHandler(BaseChart_StyleChanged);
			BaseChartStyle.PlotChanged += new EventHandler(BaseChart_PlotChanged);
			
			this.real3DView.ValueChanged += new EventHandler(BaseChart_Real3DViewChanged);
			//Marker 
			BaseChartStyle.DataPointLabel.VisibleChanged +=new EventHandler(OnDataPointVisibleChanged);
		}

		/// <summary>
		/// Set the Axis and Style in BaseChart
		/// </summary>
		protected void BindAllEvent()
		{
			// Style is bound first, then the axes and the guide line; all three need Style
			// assigned and InitializeComponent to have run.
			WriteLog( " ( BaseChart ) BindAllEvent ");
			BindingStyle();
			BindingAxis();
			BindingGuidLine();
		}
		#endregion Constructor

		#region Dispose
		/// <summary>
		/// Only components is disposed. The other references are just dropped, so axes, styles and
		/// data sets are left to their own owners or the garbage collector.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			if( disposing )
			{
				if(components != null)
					components.Dispose();

				if(navigator != null)
					navigator = null;

				if(elementStyle != null)
					elementStyle = null;

				if(xAxis != null)
					xAxis = null;

				if(yAxis != null)
					yAxis = null;

				if(zAxis != null)
					zAxis = null;

				if(additionalAxis != null)
					additionalAxis = null;

				if(chartData != null)
					chartData = null;

				if(chartDataLayout != null)
					chartDataLayout = null;

				if(chartHitTest != null)
					chartHitTest = null;

				if(datapointLabel != null)
					datapointLabel = null;

				if(real3DView != null)
					real3DView = null;

			}
			base.Dispose( disposing );
		}
		#endregion

		#region Public Variables
		/// <summary>
		/// Gets the AdditionalAxis array
		/// </summary>
		[Editor(typeof(System.ComponentModel.Design.CollectionEditor), typeof(System.Drawing.Design.UITypeEditor))]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
		public AxisCollection AdditionalAxis
		{ 
			// Created on first read, and OnAdditionalAxisChanged is attached only then, so every
			// inner style change of the collection requests a redraw.
			get
			{ 
				if (additionalAxis == null)
				{
					additionalAxis = CreateItemsCollection();
					additionalAxis.InnerStyleChanged += new EventHandler(OnAdditionalAxisChanged);
				}

				return additionalAxis;
			}
		}

		private AxisCollection CreateItemsCollection() 
		{
			return new AxisCollection();
		}

		/// <summary>
		/// Gets The X - Axis Instance
		/// </summary>
		protected XYAxis XAxis
		{
			get { return xAxis; }
		}

		/// <summary>
		/// Get or Set the X - Axis style
		/// </summary>
		public XYAxisStyle XAxisStyle
		{
			get 
			{
				// The cast throws InvalidCastException if the axis style was replaced with
				// something that is not an XYAxisStyle.
				return (XYAxisStyle)this.xAxis.Style; 
			}
			set
			{
				this.xAxis.Style = value;
			}
		}

		/// <summary>
		/// Gets The Y - Axis Instance
		/// </summary>
		protected XYAxis YAxis
		{
			get { return yAxis; }
		}

		/// <summary>
		/// Get or Set the Y - Axis Style
		/// </summary>
		public XYAxisStyle YAxisStyle
		{
			get 
			{
				return (XYAxisStyle)this.yAxis.Style; 
			}
			set
			{
				this.yAxis.Style = value;
			}
		}

		/// <summary>
		/// Gets The Z - Axis Instance
		/// </summary>
		protected XYZAxis ZAxis
		{
			get { return zAxis; }
		}

		/// <summary>
		/// Set the Z - Axis Style
		/// </summary>
		public XYZAxisStyle ZAxisStyle
		{
			get 
			{
				// Goes through the ZAxis property; the cast throws if the style is not an
				// XYZAxisStyle.
				return (XYZAxisStyle)this.ZAxis.Style; 
			}
			set
			{
				this.ZAxis.Style = value;
			}
		}

		/// <summary>
		/// Gets the rows label
		/// </summary>
		protected string[] RowsLabel
		{
			get
			{
				// Returns a fresh empty array on every call while no labels have been read.
				if(this.seriesLabels == null)
					return new string[0];
				else
					return this.seriesLabels;			
			}
		}

		/// <summary>
		/// Gets the column label
		/// </summary>
		protected string[] ColumnsLabel
		{
			get
			{
				if(this.categoriesLabels == null)
					return new string[0];
				else 
					return this.categoriesLabels;
			}
		}

		public virtual ElementStyle Style
		{
			get { return elementStyle; }
			set { elementStyle = value; }

		}

		public bool IsDataSeriesInRows
		{
			get	
			{ 
				// Without a layout the series are never treated as rows.
				return ( ChartDataLayout != null ) && ( ChartDataLayout.DataSeriesInRows == true ); 
			}
		}
		
		public ValdezoDataSet ChartData
		{
			get{return chartData;}
			set
			{
				// The new data is stored and bound whenever the value differs. Otherwise the
				// assignment is ignored.
				if(this.chartData != value)
				{
					this.chartData = value;
					// The bool that BindData returns is not used here. Invalid data still becomes
					// chartData, but labels and plot from the previous binding are left in place.
					BindData();
				}
			}
		}

		public ValdezoDataLayout ChartDataLayout
		{
			get 
			{
				if (this.chartDataLayout == null)
					return null; 

				return this.chartDataLayout;
			}
			set
			{
				// Unlike ChartData, this always rebinds, even when the same layout is assigned
				// again.
				this.chartDataLayout = value;
				BindData();
			}
		}

		public SmoothingMode SmoothingMode
		{
			get { return chartSmoothing; }
			set 
			{	
				// Only an actual change raises ChartRendering; TextSmoothing instead calls
				// Invalidate directly.
				if( this.chartSmoothing != value )
				{
					this.chartSmoothing = value; 
					OnRendering();
				}
			}
		}

		public TextRenderingHint TextSmoothing
		{
			get { return chartTextSmoothing; }
			set 
			{	
				if(this.chartTextSmoothing != value)
				{
					this.chartTextSmoothing = value; 
					Invalidate();
				}
			}
		}

		protected virtual IDataPointLabel DataPointLabel
		{
			get
			{
				// Created on first read; derived classes can override the property to supply
				// another IDataPointLabel.
				if(datapointLabel == null)
					datapointLabel = new DataPointLabel();

				return datapointLabel;
			}
		}

		public virtual GuideLine GuideLine
		{
			get { return guideLine; }
			set { guideLine = value; }
		}

		/// <summary>
		/// Set to true to Genereate Random Demo Data.
		/// </summary>
		internal bool RuntimeDemoData
		{
			get { return this.m_bRuntimeDemoData ; }
			set { this.m_bRuntimeDemoData = value; }
		}

		/// <summary>
		/// Gets or Sets the string to be display on Chart when no data is input.
		/// </summary>
		internal string NoDataInputText
		{
			get { return m_sNoDataText; }
			set 
			{
				// Null is ignored, so the no-data text always has a value to draw.
				if(null != value)
					m_sNoDataText = value; 
			}
		}

		internal bool ThrowRenderException
		{
			get { return this.throwRenderException; }
			set { this.throwRenderException = value; }
		}

		protected bool ClipChartArea
		{
			get { return clipChartArea; }
			set{clipChartArea = value;}
		}

		public ToolTip ToolTip
		{
			get { return tooltip; }
			set
			{
				// PaintChart, the mouse handlers and SupportsToolTips dereference this without a
				// null check, so it must not be set to null while the control is live.
				if(this.tooltip != value)
					this.tooltip = value; 
			}
		}

		protected HitTest ChartHitTest
		{
			get 
			{
				// Created on first read here, but PaintChart's tooltip update and HitTest use the
				// field directly and rely on InitializeToolTip having created it.
				if(chartHitTest == null)
					chartHitTest = new HitTest();

				return this.chartHitTest; 
			}
		}

		public Real3DView Real3DView
		{
			get { return real3DView; }
			set
			{
				// The new view gets the change handler; the handler on the previous view stays
				// attached. The transform is not rebuilt until the new view raises ValueChanged.
				if( this.real3DView != value )
				{
					this.real3DView = value;
					this.real3DView.ValueChanged += new EventHandler(BaseChart_Real3DViewChanged);
				}
			}
		}

		protected ChartStyle BaseChartStyle
		{
			// Throws InvalidCastException when Style is null-safe but not a ChartStyle; a null
			// Style yields null and fails at first member access.
			get {return (ChartStyle) this.Style; } 			
		}

		public virtual Plot Plot
		{
			get 
			{
				// A derived class may replace the plot through the setter, which only stores it
				// and does not update the viewport or world bound.
				if(plot == null)
					InitializePlot();

				return plot; 
			}
			set 
			{  
				this.plot = value; 
			}
		}
		#endregion Public Variables

		#region Protect Variable
		private RectangleF DrawableArea 
		{ 
			get 
			{ 
				// Every read resets the area to the client rectangle and runs a full DoLayout,
				// including bitmap allocation for axis measurement, so repeated reads are not
				// cheap.
				drawableArea = this.ClientRectangle;
				DoLayout(); 
				return drawableArea; 
			} 
		}

		protected RectangleF InternalDrawableArea 
		{ 
			// Returns the last layout result without laying out again, for use by handlers that
			// run between paints.
			get { return drawableArea; } 
		}

		protected virtual RectangleF CurrentDataRange
		{
			get{return currentDataRange;}
			set
			{
				currentDataRange = value;
			}
		}

		protected virtual PointF CurrentZDataRange
		{
			get{return this.currentZDataRange;}
			set {this.currentZDataRange = value;}
		}

		protected virtual PointF OriginalZDataRange
		{
			get{return this.originalZDataRange;}
			set {this.originalZDataRange = value;}
		}

		protected virtual RectangleF OriginalDataRange
		{
			get{return originalDataRange;}
			set
			{
				originalDataRange = value;
			}
		}

		protected virtual DemoDataType DemoDataType
		{
			get
			{
				return this.demoDataType;
			}
			set
			{
				if(this.demoDataType != value)
					this.demoDataType = value;
			}
		}

		public virtual bool SupportsToolTips
		{
			get { return this.supportsToolTips; }
			set 
			{
				if(this.supportsToolTips != value)
				{
					this.supportsToolTips = value;
					this.tooltip.Active = value;
				}
			}
		}

		#endregion Protect Variables

		#region Private Variable
		protected virtual RectangleF LeftSpace
		{
			get{return leftSpace;}
			set{leftSpace = value;}
		}

		protected virtual RectangleF RightSpace
		{
			get{return rightSpace;}
			set{rightSpace = value;}
		}

		protected virtual RectangleF TopSpace
		{
			get{return topSpace;}
			set{topSpace = value;}
		}

		protected virtual RectangleF BottomSpace
		{
			get{return bottomSpace;}
			set{bottomSpace = value;}
		}

		public bool DebugMode
		{
			get { return debugMode; }
			set 
			{ 
				debugMode = value; 
				OnRendering();
			}
		}
		#endregion Private Variable

		#region New Member
		/// <summary>
		/// Gets or Sets the a minimum data bound for the current chart.
		/// </summary>
		public float HorizontalMin
		{
			get 
			{ 
				return this.currentDataRange.Left;
			}
			set
			{
				// Only X moves and Width stays, so the right edge shifts too: with X 0 and Width
				// 10, setting 2 gives the range 2 to 12. Set the minimum before the maximum. None
				// of these setters updates the plot or raises DataRangeChanged; DataRangeManager
				// does that.
				if (this.currentDataRange.Left != value)
					this.currentDataRange.X = value;
			}
		}

		/// <summary>
		/// Gets or Sets the a maximum data bound for the current chart.
		/// </summary>
		public float HorizontalMax
		{
			get 
			{ 
				return this.currentDataRange.Right;
			}
			set
			{
				if (this.currentDataRange.Right != value)
					this.currentDataRange.Width = value - this.currentDataRange.X;
			}
		}

		/// <summary>
		/// Gets or Sets the a minimum data bound for the current chart.
		/// </summary>
		public float VerticalMin
		{
			get 
			{ 
				return this.currentDataRange.Y;
			}
			set 
			{
				// Moves Y without changing Height, so the bottom edge shifts with it, as in
				// HorizontalMin.
				if(this.currentDataRange.Y != value)
					this.currentDataRange.Y = value;
			}
		}

		/// <summary>
		/// Gets or Sets the a maximum data bound for the current chart.
		/// </summary>
		public float VerticalMax
		{
			get 
			{ 
				return this.currentDataRange.Bottom;
			}
			set 
			{ 
				if(this.currentDataRange.Bottom != value)
					this.currentDataRange.Height = value - this.currentDataRange.Y;
			}
		}
		#endregion New Member

		#region Initialize Functions

		protected virtual void InitializePlot()
		{
			// Does nothing when a plot already exists. BindData nulls the plot first so a view
			// change takes effect.
			WriteLog( " ( BaseChart ) InitializePlot" + ((ChartViews) BaseChartStyle.View).ToString() );
			
			if ( this.plot == null)
			{
				// The Real3D transform uses spherical coordinates with the horizontal angle and
				// 180 minus the vertical angle, both converted to radians: a vertical rotate of 30
				// degrees becomes 150. FixBound is set and PreAxis3D prepares the axes.
				if(BaseChartStyle.View == ChartViews.Real3D)
				{
					plot = new Graphics3D(this.ClientRectangle);
					((Graphics3D) plot).Transform=GraphicsUtil.ViewTransformMatrix3D(Coordinate.Spherical,GraphicsUtil.ToRadians(real3DView.Horizontal_Rotate),GraphicsUtil.ToRadians(180 - real3DView.Vertical_Rotate),real3DView.z,real3DLength, real3DView.RealCamera);
					((Graphics3D) plot).FixBound = true;
					PreAxis3D();
				}
				else
				{
					plot = new Graphics2D(this.ClientRectangle);
					((Graphics2D) this.Plot).Transform = GraphicsUtil.ViewTransformMatrix2D(0,0,new PointF(0,0),0);
				}	
			}
		}

		/// <summary>
		/// False only for Doughnut and Pie. Those types skip axes, grids, axis labels and depth
		/// handling and get the centred square from DoIgnoreLayout instead.
		/// </summary>
		internal bool isNotIgnorChartType( ChartTypes ct)
		{
			if(ct == ChartTypes.Doughnut || ct == ChartTypes.Pie)
				return false;

			return true;
		}

		/// <summary>
		/// Each test compares the view with one value, so at most one of the three is true; any
		/// other view value makes all three false.
		/// </summary>
		protected bool IsReal3D() { return IsReal3D( BaseChartStyle.View); }

		protected bool IsReal3D(ChartViews view) {return view == ChartViews.Real3D; }

		protected bool IsView3D() { return IsView3D(BaseChartStyle.View); }

		protected bool IsView3D(ChartViews view) {return view == ChartViews.View3D; }

		protected bool IsView2D() { return IsView2D(BaseChartStyle.View); }

		protected bool IsView2D(ChartViews view) { return view == ChartViews.View2D; }

		/// <summary>
		/// Draw the chart to specified place.
		/// </summary>
		/// <param name="g">A Graphic object used to draw this chart.</param>
		public void Draw(System.Drawing.Graphics g)
		{
			WriteLog( " (BaseChart) Draw");
			
			// Passing null as the background makes the two-argument Draw use the style's own
			// background.
			if( !this.m_bRuntimeDemoData && this.bDemoData )
				DrawNoData( g );
			else
				Draw(g, null);
			
		}

		/// <summary>
		/// Draws synchronously into a caller's Graphics, without double buffering or gray-scale.
		/// Errors are caught: with ThrowRenderException false the message and stack trace are
		/// painted over the client area; with it true UnhandledException is raised with
		/// IsTerminating set, and when nobody subscribes the error is silently dropped.
		/// </summary>
		public void Draw(System.Drawing.Graphics g, BackgroundStyle background)
		{
			WriteLog( " (BaseChart) Draw with the Background");
			if( !this.m_bRuntimeDemoData && bDemoData )
				DrawNoData( g );			
			else
			{
				try  
				{
					//Data Processing
					PreRender();

					g.SmoothingMode = chartSmoothing;
					g.TextRenderingHint = chartTextSmoothing;

					// Reading DrawableArea runs DoLayout, so axis space and depth are already
					// subtracted when the viewport is set from it.
					RectangleF bound = DrawableArea;

					UpdateViewport(Rectangle.Round(bound));

					Pre_Layout();

					// A null background falls back to the style background; a supplied one
					// replaces it for this drawing only.
					if(background == null)
						CheckChartBackground(g, bound);
					else
						CheckChartBackground(g, background, bound);

					PaintChart( g );
					DrawEvaluationText(g);

					Post_Layout();
				}
				catch ( System.Exception chartEx )
				{
					if ( !this.throwRenderException ) 
					{
						WriteLog("Error Occure : \n" + chartEx.Message.ToString() + " Stack Dump " + chartEx.StackTrace.ToString());
						g.ResetClip();
						g.DrawString("Error Occure : \n" + chartEx.Message.ToString() + " Stack Dump " + chartEx.StackTrace.ToString(), new Font( "Tahoma", 10 ), Brushes.Red, this.ClientRectangle );
					}
					else
					{
						if ( this.UnhandledException != null )
							this.UnhandledException( this, new System.UnhandledExceptionEventArgs( chartEx , true) );
					}
				}
			}
		}

		/// <summary>
		/// In View3D the clip polygon starts at the top-left corner, runs to the top-left and
		/// top-right corners shifted by the depth, down to the shifted bottom-right, then to the
		/// bottom-right and bottom-left corners, and closes. With rect (0,0,100,50) and depth
		/// (10,5) the points are (0,0), (10,-5), (110,-5), (110,45), (100,50) and (0,50), covering
		/// the front face plus the depth band. In other views the drawable area is grown by one
		/// pixel on each side.
		/// </summary>
		private Region GetClipArea()
		{
			WriteLog( " (BaseChart) GetClipArea ");

			if(IsView3D())
			{
				//View3D
				RectangleF rec = this.drawableArea;
				GraphicsPath pathline = new GraphicsPath();
		
				pathline.AddLine(rec.Location,DetectDepth(rec.Location,BaseChartStyle.Depth));
				pathline.AddLine(pathline.GetLastPoint(),DetectDepth(new PointF(rec.Right,rec.Top),BaseChartStyle.Depth));
				pathline.AddLine(pathline.GetLastPoint(),DetectDepth(new PointF(rec.Right,rec.Bottom),BaseChartStyle.Depth));
				pathline.AddLine(pathline.GetLastPoint(),new PointF(rec.Right,rec.Bottom));
				pathline.AddLine(pathline.GetLastPoint(),new PointF(rec.Left,rec.Bottom));
				pathline.CloseFigure();
				return new Region(pathline);
			}
			else
			{
				RectangleF rec = this.drawableArea;
				rec.Inflate(1,1);
				return new Region(rec);
			}
		}

		#endregion Initialize Functions

		#region Painting
		/// <summary>
		/// Paints in a fixed order: grid or 3D elements behind the series, then the series, then
		/// data labels, and finally axis labels, axis lines, scrollbars and the guide line on top.
		/// Data labels and hit regions are cleared before rendering so each paint rebuilds them,
		/// and tooltips are refreshed from the new hit regions at the end.
		/// </summary>
		private void PaintChart(System.Drawing.Graphics g)
		{
			WriteLog(" (BaseChart) PaintChart");
			if(isNotIgnorChartType(BaseChartStyle.ChartType))
			{
				if(IsReal3D())
					Check3DElement(g);
				else
					CheckDrawGrid(g);
			}

			// Render overrides add points and hit regions again during this paint, so stale
			// entries from the previous layout must be removed first.
			this.DataPointLabel.Clear();
			ChartHitTest.Clear();

			// By default the plot clips series to its world bound itself; with ClipChartArea
			// below, the GDI+ clip takes over and plot clipping is switched off.
			plot.ClipBound = plot.WorldBound;
			plot.Clipping = true;

			GraphicsContainer gc = null;
			if (this.ClipChartArea && !IsReal3D() )
			{
				gc = g.BeginContainer();
				g.SmoothingMode = chartSmoothing;
				g.TextRenderingHint = chartTextSmoothing;
				// The container isolates the clip and rendering settings, so EndContainer restores
				// the previous state, and the settings are applied again inside it. The tooltip
				// gets the same clip so hover regions match the visible area.
				g.Clip = this.GetClipArea();

				//Adjust the new tooltip wtih region
				if(tooltip != null)
					tooltip.ClipBound = g.Clip;

				plot.Clipping = false;
			}
			
			// The types are compared exactly, so a subclass of Graphics2D or Graphics3D matches
			// none of the branches. A mismatched pair behaves as follows: view Real3D with a
			// Graphics2D plot falls through to Render, and view View3D with a Graphics3D plot
			// renders nothing.
			if(BaseChartStyle.View == ChartViews.Real3D && plot.GetType().Equals(typeof(Graphics3D)))
				Render3D(g,Plot);
			else if(BaseChartStyle.View == ChartViews.View3D && plot.GetType().Equals(typeof(Graphics2D)))
				RenderView3D(g,Plot);
			else if(plot.GetType().Equals(typeof(Graphics2D)))
				Render(g,Plot);

			// Closes the clipped container before labels are drawn, so data-point labels and axes
			// are not clipped to the plot area.
			if(ClipChartArea && !IsReal3D() )
				g.EndContainer(gc);

			// Data points are skipped only for Pie or Doughnut in Real3D.
			CheckDrawDataPoint(g);

			plot.Clipping = false;

			if(isNotIgnorChartType(BaseChartStyle.ChartType))
			{
				if (!IsReal3D(BaseChartStyle.View))
				{
					// Axis decorations are drawn only outside Real3D, where Check3DElement already
					// drew them behind the series. The axis lines themselves are left out in
					// View3D.
					CheckDrawAxisLabel(g);
					if (!IsView3D(BaseChartStyle.View)) 
						CheckDrawAxis(g);
					CheckDrawScroll(g);
					CheckDrawGuideLine(g);
				}
			}

			// Copies this paint's hit regions into the tooltip, so hovering follows the latest
			// layout.
			UpdateToolTip();

			if ( debugMode )
			{
				this.DrawDataRange( g );
				this.DrawSeries( g );
				this.DrawPlotInformation( g );
				this.DrawToolTipInformation( g );
			}
		}

		/// <summary>
		/// With double buffering the chart is painted into a client-sized bitmap, filled white
		/// first when the style draws no background, and copied to the screen in one call,
		/// optionally through a gray-scale colour matrix. Any exception paints the message over the
		/// control and is sent to MDebug.SendError unless MDebug.showMessage is set. The finally
		/// block frees the buffer only when one was created, since the Graphics otherwise belongs
		/// to the paint event.
		/// </summary>
		protected override void OnPaint(PaintEventArgs pe)
		{
			WriteLog(" ( BaseChart ) OnPaint ");
			Graphics g = null;
			Bitmap tempBitmap = null;
			try
			{
				//DataProcessing
				PreRender();


				if(this.doublebuffer)
				{
					// A client area with zero width or height makes the Bitmap constructor throw
					// ArgumentException, which ends in the catch below.
					tempBitmap = new Bitmap(ClientRectangle.Width,ClientRectangle.Height);
					g = Graphics.FromImage(tempBitmap);

					if ( !this.Style.BackgroundObject.IsDraw )
						g.FillRectangle(Brushes.White,this.ClientRectangle);
				}
				else
				{
					g = pe.Graphics;
				}

				g.SmoothingMode = chartSmoothing;
				g.TextRenderingHint = chartTextSmoothing;

				RectangleF bound = DrawableArea;
				UpdateViewport(Rectangle.Round(bound));
			
				Pre_Layout();
				CheckChartBackground(g, bound);
				PaintChart( g );
				DrawEvaluationText(g);

				if(this.doublebuffer)
				{
					//Gray Scale						
					if ( this.BaseChartStyle.ColorPalette.GrayScale )
					{ 
						ImageAttributes attributes = new ImageAttributes();

						// Each output channel takes the weighted luminance of the source red,
						// green and blue, so every pixel becomes its gray equivalent. Alpha passes
						// through with weight 1.
						float[][] colorMatrixElements = { 
															new float[] {0.3f,  0.3f,  0.3f,  0,  0},
															new float[] {0.59f,  0.59f,  0.59f,  0,  0},
															new float[] {0.11f,  0.11f,  0.11f,  0,  0}, 
															new float[] {0f,  0f,  0f,  1,  0},       
															new float[] {0f,  0f,  0f,  0,  1}};
           
						// For pure red (255,0,0) each output channel becomes 0.3 * 255, about 76,
						// so red turns into a dark gray with unchanged alpha.
						ColorMatrix gray = new ColorMatrix(colorMatrixElements);

						attributes.SetColorMatrix( gray, ColorMatrixFlag.Default, ColorAdjustType.Bitmap);
      
						pe.Graphics.DrawImage(tempBitmap,
							this.ClientRectangle,
							0, 0, tempBitmap.Width, tempBitmap.Height,
							GraphicsUnit.Pixel,
							attributes);
					}
					else
					{
						// Copies the buffer unchanged at the control's origin.
						pe.Graphics.DrawImage(tempBitmap,0,0);
					}

				}

				// Post_Layout runs after the frame is on screen, matching Draw and ExportImage.
				Post_Layout();
			}
			catch ( Exception ex )
			{
				pe.Graphics.ResetClip();
				pe.Graphics.DrawString("Error Occure : \n" + ex.Message.ToString() + " Stack Dump " + ex.StackTrace.ToString(), new Font( "Tahoma", 10 ), Brushes.Red, this.ClientRectangle );
				if ( !MDebug.showMessage )
					MDebug.SendError( ex.Message.ToString() + " Stack Dump " + ex.StackTrace.ToString(), MDebug.Level.Red);
			}
			finally
			{
				// The buffer and its Graphics are released whether or not painting succeeded.
				if(tempBitmap != null)
				{
					if(g != null)
						g.Dispose();
					tempBitmap.Dispose();
				}
			}
		}

		protected override void OnSizeChanged(EventArgs e)
		{
			base.OnSizeChanged (e);
		}

		/// <summary>
		/// Between BeginInit and EndInit layout is skipped, so designer initialisation does not lay
		/// out a half-configured chart. Otherwise the layout and viewport follow the new size
		/// immediately; ResumeLayout(false) does not request another layout pass.
		/// </summary>
		protected override void OnResize(System.EventArgs e)
		{
			WriteLog( " ( BaseChart ) OnResize ");
			base.OnResize (e);
			if(!init)
			{
				this.SuspendLayout();
				DoLayout();
				UpdateViewport();
				this.ResumeLayout(false);
			}
		}
		#endregion Painting

		public void ExportImage(string filename, System.Drawing.Imaging.ImageFormat format)
		{
			ExportImage( filename, format, null );
		}

		public void ExportImage(System.IO.Stream stream, System.Drawing.Imaging.ImageFormat format)
		{
			ExportImage( stream, format, null );
		}

		/// <summary>
		/// Renders into a client-sized bitmap and saves it in the given format. Unlike OnPaint and
		/// Draw, it neither calls PreRender or DrawEvaluationText nor catches exceptions, so a
		/// rendering failure reaches the caller. A supplied background is painted with its border
		/// first, and the style background is then applied again inside the drawable area.
		/// </summary>
		public void ExportImage(System.IO.Stream stream, System.Drawing.Imaging.ImageFormat format, BackgroundStyle background)
		{
			Graphics g ;
			Bitmap tempBitmap = null;

			tempBitmap = new Bitmap(ClientRectangle.Width, ClientRectangle.Height);
			g = Graphics.FromImage(tempBitmap);

			if( background == null )
				g.FillRectangle(Brushes.White,this.ClientRectangle);
			else
			{
				// Fills the whole client rectangle and draws the border with the background's
				// alpha before the chart itself.
				background.ApplyBackgroundStyle( g, this.ClientRectangle );
				background.BorderObject.ApplyBorder( g, background.Alpha, this.ClientRectangle );
			}

			g.SmoothingMode = chartSmoothing;
			g.TextRenderingHint = chartTextSmoothing;

			RectangleF bound = DrawableArea;
			UpdateViewport(Rectangle.Round(bound));
							
			Pre_Layout();
			CheckChartBackground(g, bound);
			PaintChart( g );
	
			// The image is written to the stream before the bitmap is disposed; the stream is left
			// open for the caller.
			tempBitmap.Save(stream, format);

			tempBitmap.Dispose();
			g.Dispose();
			Post_Layout();
		}

		public void ExportImage(string filename, System.Drawing.Imaging.ImageFormat format, BackgroundStyle background)
		{
			// FileMode.CreateNew throws when the file already exists. The stream is closed even
			// if exporting throws.
			using (Stream stream = new FileStream(filename, FileMode.CreateNew))
			{
				// Flush and Close are followed by the using block's Dispose.
				ExportImage(stream, format, background);
				stream.Flush();
				stream.Close();
			}
		}

		#region DataBind
		/// <summary>
		/// Replaces missing or empty data with the Normal demo set and records that in bDemoData.
		/// It then computes the current range from the filtered data and gives it to the axes, and
		/// keeps a copy as the original range that resets go back to.
		/// </summary>
		internal void InitializeData()
		{
			WriteLog( " ( BaseChart ) InitializeData ");
			// Data counts as empty when it is null or has zero rows or zero columns; either case
			// alone switches to demo data.
			if( chartData == null || chartData.GetRowCount() == 0 || chartData.GetColumnCount() == 0 )
			{
				bDemoData = true;
				chartData = InitializeDemoData();
			}
			else if(chartData != null)
			{
				bDemoData = false;
			}
			
			// chartData is non-null by now, so PreData returns either the dataset or a filter over
			// it using the current layout.
			IValdezoData filterData = this.PreData(this.chartData, this.chartDataLayout);
			
			this.currentDataRange = InitializeDataRange(filterData);

			// Counts are captured only while both are zero; once set, later bindings leave them
			// unless a derived class clears them.
			if(this.SeriesCount == 0 && this.CategoryCount == 0)
			{
				this.SeriesCount = filterData.GetColumnCount();
				this.CategoryCount = filterData.GetRowCount();
			}

			// The base override reads currentDataRange rather than its argument; here both hold
			// the same value.
			InitializeAxisDataRange(this.currentDataRange);
			
			//Store the current DataRange variables for refrence
			this.originalDataRange = currentDataRange;
		}

		protected virtual void InitializeAxisDataRange(RectangleF dataRange)
		{
			// Both axes receive the whole rectangle; each takes the part that matches its
			// orientation.
			xAxis.SetDataBound(this.currentDataRange);
			yAxis.SetDataBound(this.currentDataRange);
		}

		/// <summary>
		/// With a negative minimum, X and Y both start at the minimum, the width is one less than
		/// the column count, the height is max minus min, and ApproximateValue pads the result.
		/// With min -10, max 30 and 5 columns: (-10,-10,4,40) becomes (-10.02,-10.2,4.02,40.2).
		/// Otherwise the range starts at 0 with a width of 90% of the row count and a height of
		/// 105% of the maximum: 20 rows and max 200 give (0,0,18,210).
		/// </summary>
		protected virtual RectangleF InitializeDataRange(IValdezoData data)
		{
			RectangleF range;

			if(data.GetDataMin() < 0)
				range = ApproximateValue(new RectangleF((float)data.GetDataMin(), (float)data.GetDataMin(),
					data.GetColumnCount() - 1, (float)data.GetDataMax() - (float)data.GetDataMin()) );
			else
				range = new RectangleF(0, 0,
					ApproximateSize(data.GetRowCount(), 90),
					ApproximateSize((float)data.GetDataMax(), 105));

			return range;
		}

		/// <summary>
		/// mds must not be null; PreData returns null for a null dataset, which the callers either
		/// return on beforehand or catch.
		/// </summary>
		private bool IsValidData(IValdezoData mds)
		{
			if( mds.GetColumnCount() == 0 || mds.GetRowCount() == 0 )
				return false;
			return true;
		}
		
		/// <summary>
		/// Stores the dataset and layout even when they are null or invalid. Valid data then runs
		/// the whole chain: data, labels, axis properties, axis labels, legend, a new plot, mapping
		/// and data range, and finally a redraw request. Unlike the parameterless overload, this
		/// one runs Pre_AxisProperties and UpdateAxisLabel before the plot is rebuilt.
		/// </summary>
		public void BindData(ValdezoDataSet dataset, ValdezoDataLayout dataLayout)
		{
			WriteLog( " (BaseChart) BindData with dataset and dataLayout") ;
			chartData = dataset;
			chartDataLayout = dataLayout;
			
			if(dataset == null)
				return;

			if( IsValidData(PreData(dataset, dataLayout)) )
			{
				InitializeData();
				InitializeLabel(PreData(dataset, dataLayout));
				Pre_AxisProperties();
				UpdateAxisLabel();

				InvalidateLegend();
		
				// If a MapData override reads Plot, the getter creates the plot at that point and
				// InitializePlot below leaves it as is.
				plot = null;
				MapData();
				InitializePlot();
				
				// Pushes the new range into the fresh plot and raises DataRangeChanged before the
				// redraw is requested.
				DataRangeManager();
				OnRendering();
			}
			else
			{
				// Marks the chart as showing no real data, so with RuntimeDemoData false both Draw
				// overloads paint the no-data text. The drawing below goes to a throwaway bitmap.
				bDemoData = true;
				
				// The Graphics and bitmap here are never shown.
				Bitmap temp = new Bitmap(this.Width,this.Height);
				Graphics graph = Graphics.FromImage(temp);
				graph.Clear(Color.White);
				DrawDataRange(graph);
				graph.Dispose();
				temp.Dispose();
			}		
		}

		/// <summary>
		/// Returns true only when the current ChartData and ChartDataLayout yield at least one row
		/// and one column and the whole chain completes. Any exception, including one thrown by a
		/// derived override or by InitializeLabel, is swallowed and reported as false.
		/// </summary>
		public bool BindData()
		{
			WriteLog( " (BaseChart) BindData " );
			try
			{
				if ( IsValidData(PreData( ChartData , ChartDataLayout ) ))
				{
					InitializeData();
					InitializeData();
					
					InitializeLabel(PreData(chartData, chartDataLayout));
					
					plot = null;
					MapData();
					InitializePlot();
				
					Pre_AxisProperties();
					UpdateAxisLabel();

					InvalidateLegend();
				
					DataRangeManager();
						
					OnRendering();
				
					return true;
				}
				else
				{
					// Unlike the two-argument overload, the invalid branch leaves bDemoData
					// unchanged.
					Bitmap temp = new Bitmap(this.Width,this.Height);
					Graphics graph = Graphics.FromImage(temp);
					graph.Clear(Color.White);
					DrawDataRange(graph);
					graph.Dispose();
					temp.Dispose();
					return false;
				}	
			}
			catch
			{
				return false;
			}
		}

		/// <summary>
		/// The width and height grow by 0.5% and the origin moves back by the same amount, so only
		/// the left and top edges are extended: X 0 and Width 100 become X -0.5 and Width 100.5,
		/// still ending at 100.
		/// </summary>
		protected virtual RectangleF ApproximateValue(RectangleF data)
		{
			float increaseX = data.Width  * 0.005f;
			float increaseY = data.Height * 0.005f;

			return new RectangleF(data.X - increaseX, data.Y - increaseY, data.Width + increaseX, data.Height + increaseY);
		}

		/// <summary>
		/// Returns the given percentage of data: 200 at 105 percent gives 210.
		/// </summary>
		protected virtual float ApproximateSize(float data, float percent)
		{
			return data * percent / 100;
		}

		/// <summary>
		/// Replaces chartData only when no layout is set, and does not rebind; a caller must bind
		/// afterwards.
		/// </summary>
		protected virtual void InitializeDemoData(DemoDataType dataType)
		{
			if(ChartDataLayout == null)
				chartData = new AutoDataSet().GetValdezoDemoDataSet(dataType);
		}

		protected virtual Valdezo.Data.DataSet.ValdezoDataSet InitializeDemoData()
		{
			return new AutoDataSet().GetValdezoDemoDataSet(Valdezo.Data.DataSet.DemoDataType.Normal);
		}

		/// <summary>
		/// On failure the demo set is assigned through the ChartData setter. Because it is a new
		/// object, the setter runs BindData again with the demo data before the caller's binding
		/// continues.
		/// </summary>
		protected virtual void MapData()
		{
			try
			{
				MapData(PreData(chartData, chartDataLayout));
			}
			catch
			{
				MDebug.Log("(BaseChartChart) Can't Map Data ");
				ChartData = new Valdezo.Data.DataSet.AutoDataSet().GetValdezoDemoDataSet(Valdezo.Data.DataSet.DemoDataType.Normal);
			}
		}

		/// <summary>
		/// A null dataset gives null. A layout wraps the dataset in a ValdezoDataFilter, so derived
		/// code always reads rows and columns through the layout's view; without a layout the
		/// dataset is used directly.
		/// </summary>
		protected virtual IValdezoData PreData(ValdezoDataSet dataset, ValdezoDataLayout dataLayout)
		{
			if(dataset == null)
				return null;
			
			if( null != dataLayout )
				return new ValdezoDataFilter(dataset,dataLayout);
			else
				return dataset;
		}

		#endregion DataBind

		#region OnRendering
		#region Layout
		/// <summary>
		/// Hook run first in OnPaint and both Draw overloads, before any layout; ExportImage does
		/// not call it.
		/// </summary>
		protected virtual void PreRender()
		{}

		/// <summary>
		/// Hook run after the viewport is set from the new layout and before anything is painted.
		/// </summary>
		protected virtual void Pre_Layout()
		{}

		/// <summary>
		/// Hook run after the chart is painted or exported.
		/// </summary>
		protected virtual void Post_Layout()
		{}

		/// <summary>
		/// Spanning is read as percentages of the area: Left and Top are the start, Width and
		/// Height the far edges. With a 400x300 area and Spanning (5,10,95,90), one percent is 4 by
		/// 3, so the bound is (20,30,360,240). Axis charts outside Real3D then lose space to axes
		/// and depth, Real3D only measures its axes, and Pie or Doughnut get a centred square.
		/// </summary>
		protected virtual void DoLayout()
		{
			WriteLog(" ( BaseChart ) DoLayout ");
			// Returns without touching drawableArea, which keeps the whole client rectangle that
			// DrawableArea set just before.
			if(!m_bRuntimeDemoData && bDemoData)
			{
				return;
			}

			float wPercent = drawableArea.Width * 0.01f;
			float hPercent = drawableArea.Height * 0.01f;

			RectangleF bound = new RectangleF(
				BaseChartStyle.Spanning.Left * wPercent,
				BaseChartStyle.Spanning.Top* hPercent,
				BaseChartStyle.Spanning.Width * wPercent - BaseChartStyle.Spanning.Left * wPercent,
				BaseChartStyle.Spanning.Height * hPercent - BaseChartStyle.Spanning.Top * hPercent);


			if( isNotIgnorChartType(BaseChartStyle.ChartType) )
			{
				if(!IsReal3D())
				{
					//here we detected the axis is reverse on not.
					if(WebMode)
						PlotInvertedDetected();

					//Resize the total space to accommodated with Axis
					bound = DoAxisLayout(bound);

					//Make room for depth
					bound.Width = bound.Width - BaseChartStyle.Depth.Width;
					bound.Height = bound.Height - BaseChartStyle.Depth.Height;
					// Height shrinks and Y moves down by the depth height, while the width loses
					// the depth width. That leaves a band above and to the right for the depth
					// offset, which DetectDepth draws as +Width horizontally and -Height
					// vertically.
					bound.Y = bound.Y + BaseChartStyle.Depth.Height;
				}
				else
				{
					// Real3D space is not reduced: the axes are measured so their text sizes are
					// known, and the returned space information is discarded.
					Bitmap measureBitmap = new Bitmap( this.Width, this.Height );
					Graphics graph = Graphics.FromImage(measureBitmap);
					graph.SmoothingMode = this.SmoothingMode;
					graph.TextRenderingHint = this.TextSmoothing;
				
					if(XAxisStyle.Visible)
						XAxis.PreRenderInfo(Plot,graph,RectangleF.Empty);
				
					if(YAxisStyle.Visible)
						YAxis.PreRenderInfo(Plot,graph,RectangleF.Empty);

					if(ZAxisStyle.Visible)
						ZAxis.PreRenderInfo(Plot,graph,RectangleF.Empty);

					graph.Dispose();
					measureBitmap.Dispose();
				}
			}
			else
			{
				//Resize the total space to accommodated with IEchart Style.
				bound = DoIgnoreLayout(bound);
			}

			drawableArea = bound;
		}

		/// <summary>
		/// Only changed flags are written. Each axis learns whether the opposite axis is inverted
		/// so it can place itself. This runs from DoLayout in WebMode; on the desktop the
		/// position-changed handlers do the same.
		/// </summary>
		private void PlotInvertedDetected()
		{
			if(Plot.VerticalInvert != YAxisStyle.Inverted)
			{
				Plot.VerticalInvert = YAxisStyle.Inverted;
				this.XAxis.OpppositeAxisInverted = YAxisStyle.Inverted;
			}

			if(Plot.HorizontalInvert != this.XAxisStyle.Inverted)
			{
				Plot.HorizontalInvert = this.XAxisStyle.Inverted;
				this.YAxis.OpppositeAxisInverted = XAxisStyle.Inverted;
			}
		}

		/// <summary>
		/// Returns the largest square centred in the bound: (20,30,360,240) gives side 240 and
		/// origin (200-120, 150-120), that is (80,30,240,240).
		/// </summary>
		private RectangleF DoIgnoreLayout(RectangleF bound)
		{
			WriteLog(" (BaseChart) DoIgnoreLayout ");
			float hypoteneuse = Math.Min(bound.Width,bound.Height);
			float tempX = (bound.Left + bound.Right) / 2 - hypoteneuse / 2;
			float tempY = (bound.Top + bound.Bottom) / 2 - hypoteneuse / 2;
			return new RectangleF(tempX,tempY,hypoteneuse,hypoteneuse);
		}

		private void UpdateViewport()
		{
			WriteLog(" (BaseChart) UpdateViewport ");
			// The comparison uses the last layout, but the assignment reads DrawableArea, which
			// lays out again from the current client size.
			if(!this.Plot.ViewportBound.Equals(Rectangle.Round(this.drawableArea)))
				this.Plot.ViewportBound = Rectangle.Round(this.DrawableArea);
		}

		private void UpdateViewport(Rectangle newViewport)
		{
			WriteLog(" (BaseChart) UpdateViewport " + newViewport.ToString());
			// Always assigns, even when the viewport is unchanged.
			this.Plot.ViewportBound = newViewport;
		}

		/// <summary>
		/// Axis sizes are measured on a scratch bitmap. CalculateAxisSpace then takes each axis's
		/// space out of bound, which is passed by reference, and returns the axis's own rectangle,
		/// so the order of calls decides which axis sits outermost. Additional axes go first, in
		/// reverse order, then X, then Y. Axes in the Center position are placed again once the
		/// viewport is known, and finally each placed axis is cross-intersected with the final plot
		/// bound.
		/// </summary>
		private RectangleF DoAxisLayout(RectangleF oldBound)
		{
			//graphic for calculate space.
			Bitmap measureBitmap = new Bitmap( this.Width, this.Height );
			Graphics graph = Graphics.FromImage(measureBitmap);
			graph.SmoothingMode = this.SmoothingMode;
			graph.TextRenderingHint = this.TextSmoothing;
			
			RectangleF bound = new RectangleF(oldBound.Location, oldBound.Size);
			
			bool additionalAxisResized = false;
			bool xAxisResized = false;
			bool yAxisResized = false;
			
			AxisSpaceInfo xInfo = AxisSpaceInfo.Empty;
			AxisSpaceInfo yInfo = AxisSpaceInfo.Empty;

			//obtain the instance of shape information
			if(XAxisStyle.Visible)
				xInfo = XAxis.PreRenderInfo(Plot,graph,RectangleF.Empty);
				
			if(YAxisStyle.Visible)
				yInfo = YAxis.PreRenderInfo(Plot,graph,RectangleF.Empty);

			// Additional axes take the current range before measuring, so their labels match the
			// visible window.
			if(additionalAxis != null && additionalAxis.Count > 0)
			{
				for(int i = this.AdditionalAxis.Count -1; i >= 0; i--)
				{
					if(additionalAxis[i].Visible)
					{
						additionalAxis[i].SetDataBound(this.CurrentDataRange);

						AxisSpaceInfo aInfo = additionalAxis[i].PreRenderInfo(Plot,graph,RectangleF.Empty);
						// The world origin mapped to the screen tells CalculateAxisSpace where a
						// crossing or centred axis must sit.
						PointF org = new PointF(0,0);
						additionalAxis[i].Bound = Valdezo.Glib.Container.Layout.LayoutUtils.CalculateAxisSpace(Plot.World2Screen(org),ref bound,aInfo);
						
						additionalAxisResized = true;
					}
				}
			}

			//Calculate Axis Space
			if(!xInfo.IsEmpty)
			{
				PointF org = new PointF(0,0);
				XAxis.Bound = Valdezo.Glib.Container.Layout.LayoutUtils.CalculateAxisSpace(Plot.World2Screen(org),ref bound,xInfo);
				xAxisResized = true;
			}

			if(!yInfo.IsEmpty)
			{
				PointF org = new PointF(0,0);
				YAxis.Bound = Valdezo.Glib.Container.Layout.LayoutUtils.CalculateAxisSpace(Plot.World2Screen(org),ref bound,yInfo);
				yAxisResized = true;
			}

			// A centred axis depends on where the origin falls inside the shrunken plot, so the
			// viewport is updated to the bound first and the centred axes are placed again. Each
			// placement shrinks bound a second time.
			if(this.XAxisStyle.Position == AxisPosition.Center || this.YAxisStyle.Position == AxisPosition.Center)
			{
				this.UpdateViewport(Rectangle.Round(bound));

				if(!xInfo.IsEmpty&& this.XAxisStyle.Position == AxisPosition.Center)
				{
					PointF org = new PointF(0,0);
					XAxis.Bound = Valdezo.Glib.Container.Layout.LayoutUtils.CalculateAxisSpace(Plot.World2Screen(org),ref bound,xInfo);
					xAxisResized = true;
				}

				if(!yInfo.IsEmpty&& this.YAxisStyle.Position == AxisPosition.Center)
				{
					PointF org = new PointF(0,0);
					YAxis.Bound = Valdezo.Glib.Container.Layout.LayoutUtils.CalculateAxisSpace(Plot.World2Screen(org),ref bound,yInfo);
					yAxisResized = true;
				}
			}

			//Cross intersect nearest axis.
			if( additionalAxisResized )
			{
				// CrossIntersect runs only after every axis has taken its space, so each axis is
				// fitted to the final plot bound.
				for(int i = 0; i < this.AdditionalAxis.Count; i++)
				{
					if(additionalAxis[i].Visible)
						Valdezo.Glib.Container.Layout.LayoutUtils.CrossIntersect(this.ClientRectangle,bound,this.additionalAxis[i]);
				}
			}

			if( xAxisResized )
				Valdezo.Glib.Container.Layout.LayoutUtils.CrossIntersect(this.ClientRectangle,bound,this.XAxis);

			if( yAxisResized )
				Valdezo.Glib.Container.Layout.LayoutUtils.CrossIntersect(this.ClientRectangle,bound,this.YAxis);

			graph.Dispose();
			measureBitmap.Dispose();
			return bound;
		}

		/// <summary>
		/// Resets all four margins to empty rectangles.
		/// </summary>
		protected virtual void ClearSpace()
		{
			TopSpace = RectangleF.Empty;
			BottomSpace = RectangleF.Empty;
			LeftSpace = RectangleF.Empty;
			RightSpace = RectangleF.Empty;
		}
		#endregion Layout

		#region Painting area
		/// <summary>
		/// Draws nothing unless the style's background is enabled and ShowWall is set; ShowWall
		/// also gates Pie and Doughnut. View3D draws perspective walls from depth and wall width.
		/// Real3D draws 3D walls with the background alpha and colour, and only when the plot is a
		/// Graphics3D. Every other case fills the drawable area flat.
		/// </summary>
		protected virtual void CheckChartBackground(Graphics g,RectangleF bound)
		{
			WriteLog(" ( BaseChart ) CheckChartBackground " + ((ChartTypes)BaseChartStyle.ChartType).ToString());

			if( elementStyle.BackgroundObject.IsDraw == true )
			{
				if( !BaseChartStyle.ShowWall)
					return;

				if(isNotIgnorChartType(BaseChartStyle.ChartType))
				{
					if(IsView3D())
						Wall.FillWall(g,BaseChartStyle.Wall,BaseChartStyle.BackgroundObject,bound,BaseChartStyle.Depth,BaseChartStyle.WallWidth,XAxisStyle.Inverted,YAxisStyle.Inverted);
					else if(IsReal3D() && plot.GetType()== typeof(Graphics3D))
						Wall.DrawWall3D(g, (Graphics3D) plot,(int)BaseChartStyle.BackgroundObject.Alpha,BaseChartStyle.BackgroundObject.FillObject.BackColor,BaseChartStyle.WallWidth / 50);
					else
						Style.BackgroundObject.ApplyBackgroundStyle(g,bound);
				}
				else
					Style.BackgroundObject.ApplyBackgroundStyle(g,bound);
			}
		}

		/// <summary>
		/// Uses the supplied background instead of the style's. For Real3D it takes the web fill
		/// colour and casts the plot to Graphics3D without checking, so a Graphics2D plot throws
		/// InvalidCastException, which Draw catches.
		/// </summary>
		protected virtual void CheckChartBackground(Graphics g,BackgroundStyle background,RectangleF bound)
		{
			if(background.IsDraw)
			{
				WriteLog(" ( BaseChart ) CheckChartBackground 3 Param " + ((ChartTypes)BaseChartStyle.ChartType).ToString());
				if( !BaseChartStyle.ShowWall)
					return;

				if(isNotIgnorChartType(BaseChartStyle.ChartType))
				{
					if(IsView3D())
						Wall.FillWall(g,BaseChartStyle.Wall,background,bound,BaseChartStyle.Depth,BaseChartStyle.WallWidth,XAxisStyle.Inverted,YAxisStyle.Inverted);
					else if(IsReal3D())
						Wall.DrawWall3D(g, (Graphics3D) plot,(int)background.Alpha,background.FillObjectWeb.BackColor,BaseChartStyle.WallWidth / 50);
					else
						background.ApplyBackgroundStyle(g,bound);
				}
				else	
					background.ApplyBackgroundStyle(g,bound);
			}
		}

		/// <summary>
		/// Desktop only. The guide line is reconfigured on every paint with the current plot, focus
		/// settings and last layout, so style changes take effect without further binding.
		/// </summary>
		protected virtual void CheckDrawGuideLine(Graphics g)
		{
			if(!WebMode)
			{
				this.guideLine.Bottom = true;
				this.guideLine.Left = false;
				this.guideLine.Plot = this.Plot;
				this.guideLine.XFocus = BaseChartStyle.Focus.X;
				this.guideLine.YFocus = BaseChartStyle.Focus.Y;
				this.guideLine.Bound = drawableArea;
				this.guideLine.DrawGuideLine(g);
			}
		}

		/// <summary>
		/// Desktop only, and only when axes are shown; each axis decides whether its own scrollbar
		/// is visible.
		/// </summary>
		protected virtual void CheckDrawScroll(Graphics g)
		{
			if( BaseChartStyle.Axis && !WebMode)
			{
				XAxis.DrawScrollBar(g);
				YAxis.DrawScrollBar(g);
			}
		}

		private void CheckDrawDataPoint(Graphics g)
		{
			// Skips data points only for Pie or Doughnut in Real3D; all other combinations draw
			// them.
			if(!IsReal3D(BaseChartStyle.View) || isNotIgnorChartType( BaseChartStyle.ChartType))
				OnDrawDataPoint(g, BaseChartStyle.DataPointLabel);
		}

		/// <summary>
		/// PaintChart calls this only for 2D views, after the series, so axis lines overlay the
		/// data.
		/// </summary>
		protected virtual void CheckDrawAxis(Graphics g)
		{
			WriteLog("(BaseChart) CheckDrawAxis");
			if(BaseChartStyle.Axis)
			{	
				XAxis.DrawAxis(g);
				YAxis.DrawAxis(g);
			
				if(additionalAxis != null)
				{
					for(int i = 0; i < this.AdditionalAxis.Count; i++)
					{
						additionalAxis[i].Draw(g);
					}
				}
			}
		}

		/// <summary>
		/// Tick labels and minor tick marks of X and Y are drawn; additional axes contribute tick
		/// labels only.
		/// </summary>
		protected virtual void CheckDrawAxisLabel(Graphics g)
		{
			//X & Y, Z & Y ,X & Z 
			if( BaseChartStyle.Axis )
			{
				XAxis.DrawTickMarkLabel(Plot,g);
				YAxis.DrawTickMarkLabel(Plot,g);

				XAxis.DrawMinorThickMark(Plot,g);
				YAxis.DrawMinorThickMark(Plot,g);
				
				//Additional Axis
				if(additionalAxis != null)
				{
					for(int i = 0; i < this.AdditionalAxis.Count; i++)
						additionalAxis[i].DrawTickMarkLabel(Plot,g);
				}
			}
		}

		/// <summary>
		/// PaintChart calls this outside Real3D before rendering, so the grid lies behind the
		/// series. View2D draws flat major grids; View3D draws perspective grids offset by depth
		/// onto the walls.
		/// </summary>
		protected virtual void CheckDrawGrid(Graphics g)
		{
			if(BaseChartStyle.Grid)
			{
				if(IsView2D())
				{	
					//X & Y, Z & Y ,X & Z 
					XAxis.DrawMajorGrid(Plot,g);	
					YAxis.DrawMajorGrid(Plot,g);	

					if(additionalAxis != null)
					{
						for(int i =0; i < this.AdditionalAxis.Count; i++)
						{
							additionalAxis[i].DrawMajorGrid(Plot,g);
						}
					}
				}
				else
				{
					XAxis.DrawPerspectiveMajorGrid(Plot,g,BaseChartStyle.Depth,BaseChartStyle.Wall);
					YAxis.DrawPerspectiveMajorGrid(Plot,g,BaseChartStyle.Depth,BaseChartStyle.Wall);
					
					if(additionalAxis != null)
					{
						for(int i =0; i < this.AdditionalAxis.Count; i++)
						{
							additionalAxis[i].DrawPerspectiveMajorGrid(Plot,g,BaseChartStyle.Depth,BaseChartStyle.Wall);
						}
					}
				}
			}
		}

		/// <summary>
		/// Draws the Real3D axes, walls and grid together, and only when the plot is a Graphics3D.
		/// </summary>
		protected virtual void Check3DElement(Graphics g)
		{
			if(plot is Graphics3D)
				XYZAxis.DrawXYZAllElement((Graphics3D) plot,g,XAxis,YAxis,ZAxis,wall3DTick,BaseChartStyle.Axis,BaseChartStyle.Grid);
		}
		#endregion Painting area

		#region Axis property chaning
		/// <summary>
		/// Axes whose labels are UserDefined keep them; the others take series or category names
		/// again. Pie and Doughnut are skipped entirely.
		/// </summary>
		protected void UpdateAxisLabel()
		{
			if(isNotIgnorChartType(BaseChartStyle.ChartType))
			{
				if(XAxis.StringLabelType != StringLabelTypes.UserDefined)
					CheckLabelType(XAxis);

				if(YAxis.StringLabelType != StringLabelTypes.UserDefined)
					CheckLabelType(YAxis);

				if(ZAxis.StringLabelType != StringLabelTypes.UserDefined)
					CheckLabelType(ZAxis);
			}
		}

		public void SetYAxisLabel(bool usedDefault)
		{
			// true picks the series names; false switches to Custom, which keeps whatever
			// StringLabels already holds, since CheckLabelType only rewrites Category and Series
			// labels.
			if(usedDefault)
				YAxis.StringLabelType = StringLabelTypes.Series;
			else
				YAxis.StringLabelType = StringLabelTypes.Custom;

			UpdateAxisLabel();
		}

		public void SetYAxisLabel(string[] labels)
		{
			// Sets the labels without a redraw request; the new text appears at the next paint.
			YAxis.StringLabels = labels;
			YAxis.StringLabelType = StringLabelTypes.Custom;
		}

		public void SetXAxisLabel(bool usedDefault)
		{
			// Same as SetYAxisLabel(bool), applied to the X axis.
			if(usedDefault)
				XAxis.StringLabelType = StringLabelTypes.Series;
			else
				XAxis.StringLabelType = StringLabelTypes.Custom;

			UpdateAxisLabel();
		}

		public void SetXAxisLabel(string[] labels)
		{
			// Sets the labels without a redraw request, like the Y overload.
			XAxis.StringLabels = labels;
			XAxis.StringLabelType = StringLabelTypes.Custom;
		}

		protected void CheckLabelType(Axis axis)
		{
			WriteLog(" (BaseChart) CheckLabelType LabelType = " + axis.StringLabelType.ToString() );
			// Category labels come from categoriesLabels and series labels from seriesLabels; when
			// the layout puts series in rows, the two arrays swap roles. The arrays must have been
			// filled by InitializeLabel, because a null array throws at its Length. Other label
			// types leave the axis untouched.
			switch(axis.StringLabelType)
			{
				case Valdezo.Glib.Axis.StringLabelTypes.Category:
					string[] tempC;
					int c= 0 ;
					if( ChartDataLayout != null && ChartDataLayout.DataSeriesInRows == true)
						tempC = seriesLabels;
					else
						tempC = categoriesLabels;

					float[] categorieValue = new float[tempC.Length];

					for(int i = 0;i < categorieValue.Length; i++)
					{
						WriteLog( " (BaseChart) CheckLabelType " + i.ToString() + " = " + tempC[i] );
						categorieValue[i] = i+c;
					}
					axis.StringLabels = tempC;
					break;
				case StringLabelTypes.Series:
					string[] tempS;
					int s= 0 ;
	
					if( ChartDataLayout != null && ChartDataLayout.DataSeriesInRows == true)
						tempS = categoriesLabels;
					else
						tempS = seriesLabels;

					float[] seriesValue = new float[tempS.Length];

					for(int i = 0;i < seriesValue.Length; i++)
					{
						seriesValue[i] = i+s;
					}
					
					axis.StringLabels = tempS;
					break;
			}
		}

		/// <summary>
		/// Reads labels from the filtered data, choosing array sizes by layout. On any failure it
		/// draws diagnostic text into a throwaway bitmap and throws a new Exception with a fixed
		/// message. The parameterless BindData catches it and returns false.
		/// </summary>
		protected virtual void InitializeLabel(IValdezoData data)
		{
			WriteLog(" (BaseChart) InitializeLabel");
			if(data == null)
				return;
			int len=0;

			try
			{
				if(chartDataLayout != null)
				{
					if(ChartDataLayout.DataSeriesInRows)
					{
						len = data.GetColumnCount();
						seriesLabels = new string[len];
						for(int i=0; i< len; i++)
						{
							seriesLabels[i] = data.GetRowLabel(i);
						}

						len = data.GetRowCount();
						categoriesLabels = new string[len];
						for(int i=0;i< len; i++)
						{
							categoriesLabels[i] = data.GetColumnLabel(i);
						}
					}
					else
					{
						len = data.GetRowCount();
						seriesLabels = new string[len];
						for(int i=0; i< len; i++)
						{
							seriesLabels[i] = data.GetRowLabel(i);
						}

						len = data.GetColumnCount();
						categoriesLabels = new string[len];
						for(int i=0;i< len; i++)
						{
							categoriesLabels[i] = data.GetColumnLabel(i);
						}
					}
				}
				else
				{
					len = data.GetRowCount();
					seriesLabels = new string[len];

					for(int i=0; i< len; i++)
					{
						seriesLabels[i] = data.GetRowLabel(i);
					}

					len = data.GetColumnCount();
					categoriesLabels = new string[len];

					for(int i=0;i< len; i++)
					{
						categoriesLabels[i] = data.GetColumnLabel(i);
					}
				}
			}
			catch(Exception e)
			{
				// The bitmap is drawn on only so the drawing code runs; nothing shows it.
				Graphics graph = Graphics.FromImage(new Bitmap( this.Width, this.Height ));

				graph.DrawString( "(BaseChart) Initialize Label \n\n " +
					"number of Label : " + len.ToString() + "\n" + 
					" Columns : " +data.GetColumnCount() + 
					"\n Rows : " + data.GetRowCount() +"\n" +
					"Error message : " + e.Message.ToString() + "\n" + 
					" Stack Dump : " + e.StackTrace.ToString() ,
					new Font("Tahoma",10), 
					Brushes.Red, 
					this.ClientRectangle );

				graph.Dispose();
				throw(new Exception("Get Label Error"));
			}
		}

		#endregion Axis property chaning

		/// <summary>
		/// Shifts a point right by the depth width and up by the depth height: (50,100) with depth
		/// (10,6) becomes (60,94).
		/// </summary>
		protected virtual PointF DetectDepth(PointF point,SizeF depth)
		{
			PointF newPoint = new PointF(point.X,point.Y);
			newPoint.X += depth.Width;
			newPoint.Y -= depth.Height;
			return newPoint;
		}

		/// <summary>
		/// Same shift using the style's depth.
		/// </summary>
		protected virtual PointF DetectDepth(PointF point)
		{
			PointF newPoint = new PointF(point.X,point.Y);
			newPoint.X += this.BaseChartStyle.Depth.Width;
			newPoint.Y -= this.BaseChartStyle.Depth.Height;

			return newPoint;
		}

		/// <summary>
		/// Half the style's depth: (50,100) with depth (10,6) becomes (55,97), the middle of the
		/// depth band.
		/// </summary>
		protected virtual PointF DetectHalfDepth(PointF point)
		{
			PointF newPoint = new PointF(point.X,point.Y);
			newPoint.X += ((ChartStyle)this.Style).Depth.Width / 2f;
			newPoint.Y -= ((ChartStyle)this.Style).Depth.Height / 2f;
			return newPoint;
		}

		/// <summary>
		/// Get the color from color palette
		/// </summary>
		/// <param name="index">The index of the color palette.</param>
		/// <returns>The color to draw in specified index.</returns>
		protected virtual Color GetStyleColor(int index)
		{
			// The index wraps around the palette: with 5 colours index 7 uses colour 2. A negative
			// index gives a negative remainder in C# and throws IndexOutOfRangeException. Palette
			// alpha applies to both branches, and an empty palette falls back to the style's
			// ForeColor.
			if(Style.ColorPalette.Palettes.Length > 0)
			{
				index %= Style.ColorPalette.Palettes.Length;
				return Color.FromArgb((int)Style.ColorPalette.Alpha,Style.ColorPalette.Palettes[index]);
			}
			else
				return Color.FromArgb((int)Style.ColorPalette.Alpha,Style.ForeColor);
		}

		/// <summary>
		/// For example, with a Log scale and base 10, 1000 becomes 3; any other scale type passes
		/// the value through.
		/// </summary>
		protected virtual double DetectXLog(double number)
		{
			double logNum = number;
			
			// The log is taken only for positive numbers and a base above 0 other than 1. Any
			// other input, zero included, passes through unchanged.
			if( this.XAxisStyle.ScaleType == AxisScaleTypes.Log && number > 0 && XAxisStyle.Logbase > 0 && XAxisStyle.Logbase != 1)
				logNum = Math.Log(number,XAxisStyle.Logbase);
		
			return logNum;
		}

		protected virtual double DetectYLog(double number)
		{
			double logNum = number;

			if(YAxisStyle.ScaleType == AxisScaleTypes.Log && number > 0 && YAxisStyle.Logbase > 0 && YAxisStyle.Logbase != 1)
				logNum = Math.Log(number,YAxisStyle.Logbase);
			
			return logNum;
		}

		protected virtual double DetectZLog(double number)
		{
			double logNum = number;
			
			// Unlike X and Y, zero passes the test here, and Math.Log returns negative infinity
			// for it.
			if(ZAxisStyle.ScaleType == AxisScaleTypes.Log && number >= 0 && ZAxisStyle.Logbase > 0 && ZAxisStyle.Logbase != 1)
				logNum = Math.Log(number,ZAxisStyle.Logbase);
			
			return logNum;
		}

		protected virtual double DetectAdditionalAxisLog(double number, AdditionalAxis additionalAxis)
		{
			double logNum = number;
			
			// Same rule as DetectZLog, with the scale and base read from the given additional
			// axis.
			if(additionalAxis.ScaleType == AxisScaleTypes.Log && number >= 0 && additionalAxis.Logbase > 0 && additionalAxis.Logbase != 1)
				logNum = Math.Log(number,additionalAxis.Logbase);
			
			return logNum;
		}

		protected int SeriesCount
		{
			// Holds the series count from the first valid binding; DrawSeries shows it in debug
			// mode.
			get { return _seriesCount; }
			set { _seriesCount = value; }
		}

		protected int CategoryCount
		{
			get { return _valueCount; }
			set { _valueCount = value; }
		}

		#region Change_Data_Bound

		/// <summary>
		/// In Real3D a restore request puts the sending axis back to the original range; the Y axis
		/// uses a square 0-to-SeriesCount range when it does not show value labels. Any other bound
		/// change copies only the sender's extent into the current range, X into Left and Width, Y
		/// into Top and Height, and Z into the Z range. DataRangeManager then pushes the result
		/// into the plot. Other views go to the 2D handler.
		/// </summary>
		private void XYZAxis_DataBoundChanged(object sender, DataBoundEventArgs e)
		{
			WriteLog( " (BaseChart) XYZAxis_DataBoundChanged Name : " + ((Axis) sender).Style.Name + 
				"Data :" + e.DataBound  .ToString() + e.ScaleType.ToString() + ((AxisTypes) e.AxisType ).ToString() );
			
			RectangleF tempCurrentRange = this.CurrentDataRange;
			
			if(IsReal3D())
			{
				if(e.RestoreOriginal)
				{
					if (sender.Equals(this.XAxis))
						this.XAxis.SetDataBound(this.OriginalDataRange);

					if (sender.Equals(this.YAxis))
					{
						if ( e.LabelType == AxisLabelTypes.ValueLabel)
							this.YAxis.SetDataBound(this.OriginalDataRange);
						else
							this.YAxis.SetDataBound(new RectangleF(0,0,this.SeriesCount,this.SeriesCount));
					}
					
					if (sender.Equals(this.ZAxis))
						this.ZAxis.SetDataBound(this.OriginalZDataRange.Y , this.OriginalZDataRange.X);
				}
				else
				{	
					if (sender.Equals(this.XAxis))
						this.CurrentDataRange = new RectangleF(e.DataBound.Left,tempCurrentRange.Top,e.DataBound.Width,tempCurrentRange.Height);

					if (sender.Equals(this.YAxis))
						this.CurrentDataRange = new RectangleF(tempCurrentRange.Left,e.DataBound.Top,tempCurrentRange.Width,e.DataBound.Height);
					
					if (sender.Equals(this.ZAxis))
						this.CurrentZDataRange = new PointF(e.DataBound.Left,e.DataBound.Right);
				}
				this.DataRangeManager();
			}
			else
				this.XYAxis_DataBoundChanged(sender,e);
		}

		/// <summary>
		/// A restore puts the sending axis back to the original range. Otherwise the X axis
		/// replaces Left and Width and the Y axis replaces Top and Height: current (0,0,20,100) and
		/// an X bound from 5 to 10 give (5,0,5,100). The plot is updated either way.
		/// </summary>
		private void XYAxis_DataBoundChanged(object sender, DataBoundEventArgs e)
		{
			WriteLog( " (BaseChart) XYAxis_DataBoundChanged " + e.DataBound.ToString() );
			RectangleF tempCurrentRange = this.CurrentDataRange;

			if(e.RestoreOriginal)
			{
				if (sender.Equals(this.XAxis))
				{
					this.XAxis.SetDataBound(this.OriginalDataRange);
				}
				if (sender.Equals(this.YAxis))
					this.YAxis.SetDataBound(this.OriginalDataRange);
			}
			else
			{	
				if (sender.Equals(this.XAxis))
					this.CurrentDataRange = new RectangleF(e.DataBound.Left,tempCurrentRange.Top,e.DataBound.Width,tempCurrentRange.Height);

				if (sender.Equals(this.YAxis))
					this.CurrentDataRange = new RectangleF(tempCurrentRange.Left,e.DataBound.Top,tempCurrentRange.Width,e.DataBound.Height);
			}

			this.DataRangeManager();
		}
		#endregion Change_Data_Bound

		/// <summary>
		/// View2D and View3D take the range as the plot's world bound; Real3D sets X, Y and Z
		/// extents on a Graphics3D, with the Z minimum and maximum from currentZDataRange.
		/// DataRangeChanged is raised in every case, also when neither branch applied.
		/// </summary>
		protected virtual void DataRangeManager()
		{
			WriteLog(" (BaseChart) OnDataRangeManager " );
			if( IsView2D() || IsView3D() )
				Plot.WorldBound = CurrentDataRange; 
			else if(plot is Graphics3D)
				((Graphics3D) Plot).SetWorld3DBound(CurrentDataRange.Left,CurrentDataRange.Right,CurrentDataRange.Top,CurrentDataRange.Bottom,this.currentZDataRange.X,this.currentZDataRange.Y);

			OnDataRangeChanged();
		}

		protected virtual PointF XAutoRange(RectangleF originRange, RectangleF currentRange)
		{
			// The base ignores the current range and returns the original X extent as (left,
			// right).
			return new PointF(originRange.Left, originRange.Right);
		}

		protected virtual PointF YAutoRange(RectangleF originRange, RectangleF currentRange)
		{
			// Returns the original vertical extent as (top, bottom).
			return new PointF(originRange.Top, originRange.Bottom);
		}

		protected virtual PointF ZAutoRange(PointF originRange, PointF currentRange)
		{
			// Returns the original Z extent unchanged.
			return new PointF(originRange.X, originRange.Y);
		}

		/// <summary>
		/// Hook called during binding before axis labels are refreshed.
		/// </summary>
		protected virtual void Pre_AxisProperties()
		{
			WriteLog(" ( BaseChart ) Pre_AxisProperties ");
		}

		protected virtual void PreXAxis3D()
		{
		}

		protected virtual void PreYAxis3D()
		{
		}

		protected virtual void PreZAxis3D()
		{
		}

		/// <summary>
		/// Restores both axes to the original range and pushes it into the plot; the base ignores
		/// oldOrigin.
		/// </summary>
		protected virtual void PreAxis2D(RectangleF oldOrigin)
		{
			XAxis.SetDataBound(this.OriginalDataRange);
			YAxis.SetDataBound(this.OriginalDataRange);
			DataRangeManager();
		}
		#endregion OnRendering

		#region AdditonalAxis
		/// <summary>
		/// Any change inside the additional-axis collection requests a redraw.
		/// </summary>
		protected void OnAdditionalAxisChanged( object sender, EventArgs e )
		{
			OnRendering();
		}
		#endregion

		#region Operator
		private void UpdateScale()
		{}

		//Reset Focus
		protected void ResetFocus()
		{
			// Both axes go back to Auto scaling and the original range, then the scrollbars are
			// hidden. Their visibility handlers act only when a bar becomes visible, so hiding
			// them does not recompute limits.
			XAxisStyle.ScaleType = AxisScaleTypes.Auto;
			YAxisStyle.ScaleType = AxisScaleTypes.Auto;

			YAxis.SetDataBound(this.OriginalDataRange);
			XAxis.SetDataBound(this.OriginalDataRange);

			XAxisStyle.ScrollBar.Visible = false; 
			YAxisStyle.ScrollBar.Visible = false;
		}

		/// <summary>
		/// Does nothing in Real3D. The focus edges are truncated to integers, so 2.7 to 9.3 gives 2
		/// and 9, LargeChange 7 and Value 2. A span of 2 or less uses LargeChange 2. Making the bar
		/// visible first lets its visibility handler set Minimum and Maximum before Value is
		/// assigned.
		/// </summary>
		protected void SetFocusOnAxisX(RectangleF focusBound)
		{
			if(!IsReal3D(BaseChartStyle.View))
			{
				int xBottom = (int)focusBound.Left;
				int xtop = (int)focusBound.Right;

				MDebug.Log( " ( BaseChart ) Set X - Axis Focus from " + xBottom.ToString() + " To " +  xtop.ToString() );

				XAxisStyle.ScrollBar.Visible =true;

				if (xtop - xBottom > 2)
					XAxisStyle.ScrollBar.LargeChange = (xtop - xBottom);
				else
					XAxisStyle.ScrollBar.LargeChange = 2;

				XAxisStyle.ScrollBar.Value = xBottom;
			}
		}

		protected void SetFocusOnAxisY(RectangleF focusBound)
		{
			if(!IsReal3D(BaseChartStyle.View))
			{
				int yBottom = (int)focusBound.Top;
				int ytop = (int)focusBound.Bottom;

				// As on X, visibility comes first so the bar's limits come from the original range
				// before LargeChange and Value are set.
				YAxisStyle.ScrollBar.Visible =true;

				MDebug.Log( " ( BaseChart ) Set Y - Axis Focus from " + ytop.ToString() + " To " +  yBottom.ToString() );

				// Here yBottom holds Top and ytop holds Bottom. LargeChange takes their difference
				// when it is above 2 and is 2 otherwise. The scroll value starts from yBottom.
				if(ytop - yBottom > 2)
					YAxisStyle.ScrollBar.LargeChange = ytop - yBottom;
				else
					YAxisStyle.ScrollBar.LargeChange = 2;
			
				YAxisStyle.ScrollBar.Value = yBottom;
			}
		}
		#endregion Operator

		#region SeriesStyle
		/// <summary>
		/// The caller owns the returned pen and must dispose it.
		/// </summary>
		protected Pen SetSeriesPen(LineSeriesStyle style, Color color)
		{
			Pen pen = new Pen(color,style.Thickness);
			pen.EndCap = style.EndCapStyle;
			pen.DashStyle = style.DashStyle;
			pen.LineJoin = style.LineJoin;
			
			return pen;
		}

		protected Marker SetSeriesMarker(MarkerProperties marker)
		{
			// The factory picks the marker shape; the given properties are attached as they are.
			Marker seriesMarker = Valdezo.Elements.Markers.MarkerFactory.MakeMarker(marker.MarkerType);
			seriesMarker.markerProperties = marker;
			return seriesMarker;
		}

		protected Marker SetSeriesMarker(MarkerType markerType)
		{
			// Same as the other overload, but with default marker properties.
			Marker seriesMarker = Valdezo.Elements.Markers.MarkerFactory.MakeMarker(markerType);
			seriesMarker.markerProperties = new MarkerProperties();
			return seriesMarker;
		}

		protected Size SetMarkerSize(SizeF input, float factor)
		{
			// The size scales with the larger side of the drawable area: size 4, factor 0.0025 and
			// a 400x300 area give 4 * 0.0025 * 400 = 4 pixels. Each DrawableArea read runs a full
			// layout.
			return new Size((int) (input.Width * factor * Math.Max(this.DrawableArea.Width,this.DrawableArea.Height)), (int)(input.Height * factor * Math.Max(this.DrawableArea.Width,this.DrawableArea.Height)));
		}

		protected Size SetMarkerSize(float input, float factor)
		{
			return new Size((int) (input * factor * Math.Max(this.DrawableArea.Width,this.DrawableArea.Height)), (int)(input * factor * Math.Max(this.DrawableArea.Width,this.DrawableArea.Height)));
		}
		#endregion SeriesStyle

		#region Annotation
		/// <summary>
		/// The style argument is not used; the label style always comes from BaseChartStyle.
		/// </summary>
		protected virtual void OnDrawDataPoint(Graphics g, DataPointLabelStyle style)
		{
			DataPointLabel.DrawDataPoint(g, Plot, BaseChartStyle.DataPointLabel);
		}

		/// <summary>
		/// Adds one data point per cell of data. X maps the column and Y the value; when stacked,
		/// the value is the running sum of rows 0 to r in that column, so column values 2, 3 and 4
		/// give 9 at row 2. In Real3D, X is the column, Y the row plus half a slot and Z the value.
		/// The last argument is the cell's share of dataMax for its column: 3 of 12 gives 25.
		/// columns needs at least as many entries as there are rows, rows as many as columns, and
		/// dataMax one per column.
		/// </summary>
		protected virtual void AddDataPoint(float[,] data, float[] dataMax , string[] columns, string[] rows, bool stacked)
		{
			WriteLog(" ( BaseChart ) AddDataPoint(float[,] data, float[] dataMax... ::: Stacked = " + stacked.ToString());
			if(data == null) return;

			float accumulate = 0;
			int rowCount = data.GetLength(0);
			int columnCount = data.GetLength(1);
			bool real3D = IsReal3D();

			PointF point;
			Point3DF point3D = Point3DF.Empty;
			
			for(int r = 0;r < rowCount;r++)
			{
				for(int c = 0;c < columnCount;c++)
				{
					//accumulate must be init to zero
					accumulate = 0f;
					if(stacked)
					{
						for(int i = 0;i <= r;i++)
							accumulate += data[i,c];
					}
					else
						accumulate = data[r,c];

					if(real3D)
					{
						point3D.X = (float) XAxis.MapValue(c);
						point3D.Y = (float) YAxis.MapValue(r) + 0.5f;
						point3D.Z = (float) ZAxis.MapValue((accumulate));
						DataPointLabel.Add(new DataPoint(point3D,point3D,columns[r],r,rows[c],c,data[r,c],data[r,c] / dataMax[c] * 100f));
					}
					else
					{
						point = new PointF( (float)XAxis.MapValue(c), (float) YAxis.MapValue(accumulate));
						 DataPointLabel.Add(new DataPoint(point,point,columns[r],r,rows[c],c,data[r,c],data[r,c] / dataMax[c] * 100f));
					}
				}
			}
	
		}

		/// <summary>
		/// The horizontal variant maps the value on X and the column on Y, or on Z in Real3D, where
		/// Y gets the row plus half a slot. Stacking works as in AddDataPoint. The last argument
		/// receives the raw value instead of a percentage.
		/// </summary>
		protected virtual void AddHorizontalDataPoint(float[,] data, string[] columns, string[] rows, bool stacked)
		{
			if(data == null) return;

			float accumulate = 0;
			int rowCount = data.GetLength(0);
			int columnCount = data.GetLength(1);

			bool real3D = IsReal3D();

			PointF point = PointF.Empty;
			Point3DF point3D = Point3DF.Empty;
			
			for(int r = 0;r < rowCount;r++)
			{
				for(int c = 0;c < columnCount;c++)
				{
					//accumulate must be init to zero
					accumulate = 0f;
					if(stacked)
					{
						for(int i = 0;i <= r;i++)
							accumulate += data[i,c];
					}
					else
						accumulate = data[r,c];

					if(real3D)
					{
						point3D.X = (float) XAxis.MapValue((accumulate));
						point3D.Y = (float) YAxis.MapValue(r) + 0.5f;
						point3D.Z = (float) ZAxis.MapValue(c);
						DataPointLabel.Add(new DataPoint(point3D,point3D,columns[r],r,rows[c],c,data[r,c],data[r,c]));
					}
					else
					{
						point.X = (float) XAxis.MapValue((accumulate));
						point.Y = (float) YAxis.MapValue(c);
						DataPointLabel.Add(new DataPoint(point,point,columns[r],r,rows[c],c,data[r,c],data[r,c]));
					}
				}
			}
		}
		#endregion Annotation

		#region ToolTips
		/// <summary>
		/// Attaches a new tooltip to this control and starts an empty hit-test list; the mouse
		/// handlers and PaintChart need both to exist.
		/// </summary>
		private void InitializeToolTip()
		{
			WriteLog( " (BaseChart) InitializeToolTip");
			tooltip = new ToolTip();
			tooltip.Control = this;
			chartHitTest = new HitTest();
		}

		private void UpdateToolTip()
		{
			// Skipped in design mode. Otherwise the tooltip's regions are replaced entirely by
			// this paint's hit regions whenever tooltips or data-point highlighting are on.
			if(this.tooltip.Active || this.ToolTip.HighLightDataPoint)
				if ( !this.IsChartDesignMode )
				{
					tooltip.Clear();
					tooltip.AddRange(chartHitTest.ToArray());
				}
		}

		/// <summary>
		/// A hit region is registered only when a data point exists for that column and row, so
		/// Render overrides must add their points before calling this. The rectangle becomes the
		/// region and the point's numbers, labels and value are copied.
		/// </summary>
		protected internal void UpdateToolTip(RectangleF rec,int col,int row)
		{
			DataPoint _dataPoint;
			HitTestInfo hit = new HitTestInfo();
			
			_dataPoint = this.DataPointLabel.GetDataPoint(col,row);

			if(!_dataPoint.IsEmpty)
			{
				hit.SetRegion(rec);
				hit.ColumnNumber = _dataPoint.ColumnNumber;
				hit.RowNumber = _dataPoint.RowNumber;
				hit.ColumnLabel = _dataPoint.ColumnLabel;
				hit.RowLabel = _dataPoint.RowLabel;
				hit.Value = _dataPoint.Value;
				this.ChartHitTest.Add(hit);
			}
		}

		/// <summary>
		/// Same as the rectangle overload, with a polygon as the region.
		/// </summary>
		protected internal void UpdateToolTip(PointF[] polygon,int col,int row)
		{
			DataPoint _dataPoint;
			HitTestInfo hit = new HitTestInfo();
			
			_dataPoint = this.DataPointLabel.GetDataPoint(col,row);

			if(!_dataPoint.IsEmpty)
			{
				hit.SetRegion(polygon);
				hit.ColumnNumber = _dataPoint.ColumnNumber;
				hit.RowNumber = _dataPoint.RowNumber;
				hit.ColumnLabel = _dataPoint.ColumnLabel;
				hit.RowLabel = _dataPoint.RowLabel;
				hit.Value = _dataPoint.Value;
				this.ChartHitTest.Add(hit);
			}
		}
		
		/// <summary>
		/// The path becomes the region when the HitTestInfo is created; the 3D drawing helpers pass
		/// their projected outlines here.
		/// </summary>
		protected internal void UpdateToolTip(GraphicsPath gp,int col,int row)
		{
			DataPoint _dataPoint;
			HitTestInfo hit = new HitTestInfo(gp);

			_dataPoint = this.DataPointLabel.GetDataPoint(col,row);

			if(!_dataPoint.IsEmpty)
			{
				hit.ColumnNumber = _dataPoint.ColumnNumber;
				hit.RowNumber = _dataPoint.RowNumber;
				hit.ColumnLabel = _dataPoint.ColumnLabel;
				hit.RowLabel = _dataPoint.RowLabel;
				hit.Value = _dataPoint.Value;
				this.ChartHitTest.Add(hit);
			}
		}

		/// <summary>
		/// With useLabel true, the data point's own label is also copied onto the hit region.
		/// </summary>
		protected internal void UpdateToolTip(GraphicsPath gp, int col, int row, bool useLabel)
		{
			DataPoint _dataPoint;
			HitTestInfo hit = new HitTestInfo(gp);

			_dataPoint = this.DataPointLabel.GetDataPoint(col,row);

			if(!_dataPoint.IsEmpty)
			{
				hit.ColumnNumber = _dataPoint.ColumnNumber;
				hit.RowNumber = _dataPoint.RowNumber;
				hit.ColumnLabel = _dataPoint.ColumnLabel;
				hit.RowLabel = _dataPoint.RowLabel;
				hit.Value = _dataPoint.Value;
				if(useLabel)
					hit.Label = _dataPoint.Label;

				this.ChartHitTest.Add(hit);
			}
		}
		#endregion ToolTips

		#region LegendEvent

		/// <summary>
		/// True only when both the primary and the secondary legend handlers are attached.
		/// </summary>
		public bool BindedLegendEvent()
		{
			if(PrimaryLegendRequestData == null)
				return false;
			else if(SecondaryLegendRequestData == null)
				return false;
			return true;
		}

		/// <summary>
		/// 0 selects the primary legend and 1 the secondary; any other number gives null.
		/// </summary>
		public LegendItemsEventArgs GetLegendItems(int number)
		{
			//Primary Legend
			if(number == 0 )
				return GetPrimaryLegendItems();

			//Secondary Legend
			if(number == 1 )			
				return GetSecondaryLegendItems();

			return null;
		}

		protected virtual LegendItemsEventArgs GetPrimaryLegendItems()
		{
			WriteLog( " ( BaseChart ) GetPrimaryLegendItems ");	
			return null;
		}

		protected virtual LegendItemsEventArgs GetSecondaryLegendItems()
		{			
			WriteLog( " ( BaseChart ) GetSecondaryLegendItems ");
			return null;
		}

		internal void BaseChart_LegendChanged(EventArgs e)
		{
			if(LegendStyleChanged != null)
				LegendStyleChanged(this,EventArgs.Empty);
		}

		/// <summary>
		/// Raises both legend requests. Nothing is raised while chartData is null, and the base
		/// item builders return null, so handlers receive null unless a derived class overrides
		/// them.
		/// </summary>
		public void InvalidateLegend()
		{
			OnPrimaryLegendVisibleChanged(null,EventArgs.Empty);
			OnSecondaryLegendVisibleChanged(null,EventArgs.Empty);
		}

		public void OnPrimaryLegendVisibleChanged(object sender, System.EventArgs e)
		{
			WriteLog( " ( BaseChart ) OnPrimaryLegendVisibleChanged ");
			if(chartData == null) return;
			OnPrimaryLegendRequestData(GetPrimaryLegendItems());
		}

		public void OnSecondaryLegendVisibleChanged(object sender, System.EventArgs e)
		{
			WriteLog( " ( BaseChart ) OnSecondaryLegendVisibleChanged ");
			if(chartData == null) return;
			OnSecondaryLegendRequestData(GetSecondaryLegendItems());
		}

		protected virtual void OnPrimaryLegendRequestData(LegendItemsEventArgs liea)
		{
			WriteLog( " ( BaseChart ) OnPrimaryLegendRequestData ");
			if(PrimaryLegendRequestData != null)
				PrimaryLegendRequestData(this,liea);
		}

		protected virtual void OnSecondaryLegendRequestData(LegendItemsEventArgs liea)
		{			
			WriteLog( " ( BaseChart ) OnSecondaryLegendRequestData ");
			if(SecondaryLegendRequestData != null)
				SecondaryLegendRequestData(this,liea);
		}
		#endregion LegendEvent

		#region Tempate Line
		/// <summary>
		/// The pen starts from the shared line properties and takes the per-series style when
		/// prop.Series is set. The colour comes from the palette unless OutLineSameColor is set.
		/// Lines are drawn when per-series styles are off, or when this series' style is visible:
		/// StepLine uses steps, L straight segments with connected styles, and anything else a
		/// curve with tension divided by 100, so 50 becomes 0.5. The plot must be a Graphics2D,
		/// since the as-cast gives null otherwise.
		/// </summary>
		protected void Draw2DLineSeries(System.Drawing.Graphics g, LineProperties prop, int numofSeries, PointF[] pts, Valdezo.Advanced.InternalConnectedStyle[] connectedStyles)
		{
			Pen pen = new Pen(BaseChartStyle.ForeColor,prop.Thickness);
						
			Color seriesColor = BaseChartStyle.ForeColor;
			Size size = new Size(0,0);
			Graphics2D plot2d = this.Plot as Graphics2D;
			
			pen.EndCap = prop.EndCapStyle;
			pen.DashStyle = prop.DashStyle;
			pen.LineJoin = prop.LineJoin;

			if( prop.Series )
			{
				pen.EndCap = prop.SeriesStyle[numofSeries].EndCapStyle;
				pen.DashStyle = prop.SeriesStyle[numofSeries].DashStyle;
				pen.LineJoin = prop.SeriesStyle[numofSeries].LineJoin;
				pen.Width = prop.SeriesStyle[numofSeries].Thickness;
			}

			if( !this.BaseChartStyle.OutLineSameColor  )
				pen.Color = seriesColor = GetStyleColor(numofSeries);

			//Draw Lines
			if ( prop.Series && prop.SeriesStyle[numofSeries].Visible )
			{
				if(prop.LineSeriesType == LineSeriesType.StepLine)
					plot2d.DrawStepLines(g,pen,pts);
				else if(prop.LineSeriesType == LineSeriesType.L)
					plot2d.DrawLines(g, pen, pts, connectedStyles);
				else
					plot2d.DrawCurve(g,pen,pts,(float)prop.Tension / 100);
			}
			else if (!prop.Series)
			{
				if(prop.LineSeriesType == LineSeriesType.StepLine)
					plot2d.DrawStepLines(g,pen,pts);
				else if(prop.LineSeriesType == LineSeriesType.L)
					plot2d.DrawLines(g, pen, pts, connectedStyles);
				else
					plot2d.DrawCurve(g,pen,pts,(float)prop.Tension / 100);
			}

			//Draw Markers
			Marker marker;
			if(BaseChartStyle.Marker )
			{
				// With MultiMarker each series takes a marker type by cycling through the enum
				// names, numofSeries modulo their count, so series 0, 1, 2 get the first three
				// types.
				string[] tempStr = System.Enum.GetNames(typeof(MarkerType));
				if(prop.Series)
				{	
					marker = SetSeriesMarker(prop.SeriesStyle[numofSeries].MarkerType);
					
					// Marker pixel size follows the drawable area through SetMarkerSize; with a
					// non-flat end cap the last point gets no marker, leaving the cap visible.
					size = SetMarkerSize(prop.SeriesStyle[numofSeries].MarkerSize,0.0025f);
					
					for(int i = 0;i < pts.Length;i++)
					{
						if(i == pts.Length - 1 && prop.EndCapStyle != LineCap.Flat)
							continue;
						
						marker.Draw(g,size,Point.Round(pts[i]),seriesColor);
					}
				}
				else
				{
					if(prop.MultiMarker)
					{
						marker = SetSeriesMarker((MarkerType)System.Enum.Parse(typeof(MarkerType),tempStr[numofSeries % tempStr.Length]));
						marker.markerProperties = BaseChartStyle.MarkerProperties;
					}
					else
					{
					marker = SetSeriesMarker(BaseChartStyle.MarkerProperties);
					}

					size = SetMarkerSize(BaseChartStyle.MarkerProperties.MarkerSize.Width, 0.0025f);
					for(int i = 0;i < pts.Length;i++)
					{
						if(i == pts.Length - 1 && prop.EndCapStyle != LineCap.Flat)
							continue;
						
						marker.Draw(g,size,Point.Round(pts[i]),seriesColor);
					}
				}
			}
			
			pen.Dispose();
		}
			
		/// <summary>
		/// Builds a Bezier tube through the points, draws it with the palette's wireframe setting
		/// and registers its projected outline as the hit region for that column and row.
		/// </summary>
		protected void Draw3DCurveSeries(System.Drawing.Graphics g, Valdezo.Glib.Drawing.Drawing3D.Graphics3D plot, Color fillColor, Color edgeColor, Point3DF[] points, float tension, float lineWidth, int col,int row)
		{
			Object3D bz;
			bz = new BezierCurve(points,row,10, lineWidth, tension);
			
			bz.EdgeColor = edgeColor;
			bz.FillColor = fillColor;

			plot.DrawObject3D(g,bz,Style.ColorPalette.Wireframe);

			UpdateToolTip(plot.GetObject3DPath(bz), col, row);
		}

		protected void Draw3DLine(System.Drawing.Graphics g, Valdezo.Glib.Drawing.Drawing3D.Graphics3D plot, Color fillColor, Color edgeColor, Point3DF pt1, Point3DF pt2, float tickness, float lineWidth, int col,int row)
		{
			// The line is placed inside its row slot: with Y 2 and lineWidth 0.3, the end point
			// gets Y 2.3 and the start point Y 2.7. The outline of the drawn line becomes the hit
			// region.
			pt2.Y = pt1.Y + lineWidth;
			pt1.Y = pt1.Y + 1- lineWidth;
			
			Object3D l3d = new Line3D(pt1,pt2,tickness);
			l3d.EdgeColor = edgeColor;
			l3d.FillColor = fillColor;

			plot.DrawObject3D(g,l3d,Style.ColorPalette.Wireframe);

			UpdateToolTip(plot.GetObject3DPath(l3d), col, row);
		}

		/// <summary>
		/// Draws a step as two segments: from pt1 to a corner that has pt2's X and Y and pt1's Z,
		/// then from that corner, with its Y reset to pt1's, to pt2. Both outlines are merged into
		/// one hit region.
		/// </summary>
		protected void Draw3DLineStep(System.Drawing.Graphics g, Valdezo.Glib.Drawing.Drawing3D.Graphics3D plot, Color fillColor, Color edgeColor, Point3DF pt1, Point3DF pt2, float tickness, float lineWidth, int col,int row)
		{
			pt2.Y = pt1.Y + lineWidth;
			pt1.Y = pt1.Y + 1- lineWidth;
			
			Point3DF pt3 = new Point3DF(pt2.X,pt2.Y,pt1.Z);
			GraphicsPath gptmp = new GraphicsPath();
			
			Object3D l3d = new Line3D(pt1,pt3,tickness);
			l3d.EdgeColor = edgeColor;
			l3d.FillColor = fillColor;

			plot.DrawObject3D(g,l3d,Style.ColorPalette.Wireframe);
			
			gptmp.AddPath(plot.GetObject3DPath(l3d),true);

			pt3.Y = pt1.Y;

			l3d = new Line3D(pt3,pt2,tickness);
			l3d.EdgeColor = edgeColor;
			l3d.FillColor = fillColor;

			plot.DrawObject3D(g,l3d,Style.ColorPalette.Wireframe);

			gptmp.AddPath(plot.GetObject3DPath(l3d),true);
			
			UpdateToolTip(gptmp, col, row);
		}
		#endregion Tempate Line

		#region Template Histogram
		/// <summary>
		/// Fills the bar with a half-transparent gray-to-white gradient whose bell peaks at 70%
		/// along the gradient. The angle is -180 for vertical bars and -90 for horizontal ones.
		/// </summary>
		protected void Draw2DCylinderShadow(System.Drawing.Graphics g, RectangleF bound, bool vertical)
		{
			float angle = -180;

			if(!vertical)
				angle = -90;

			LinearGradientBrush gb = new LinearGradientBrush(bound,Color.FromArgb(100,128,128,128),Color.FromArgb(100,Color.White),angle);
			gb.SetSigmaBellShape(0.700f);
			g.FillRectangle(gb,bound);
			
			gb.Dispose();
		}
		#endregion Template Histogram

		/// <summary>
		/// In the 3D views, a solid transparent background on axis charts becomes Gainsboro so the
		/// walls are visible; in View2D a solid Gainsboro background becomes transparent again.
		/// WebMode edits the web fill and the desktop the regular fill, and Pie and Doughnut are
		/// left alone in the 3D views.
		/// </summary>
		protected virtual void CheckBackColorViewer(ChartViews view)
		{
			WriteLog( " Changed BackColor to Default is Color.WhiteSmoke" + view.ToString() );
			Color oldColor = Color.Gainsboro;

			if(IsReal3D())
			{
				if(isNotIgnorChartType(BaseChartStyle.ChartType))
				{
					if(WebMode)
					{
						if(BaseChartStyle.BackgroundObject.FillObjectWeb.BackColor == Color.Transparent && BaseChartStyle.BackgroundObject.FillStyle == FillStyle.Color)
							BaseChartStyle.BackgroundObject.FillObjectWeb.BackColor = oldColor;
					}
					else
					{
						if(BaseChartStyle.BackgroundObject.FillObject.BackColor == Color.Transparent && BaseChartStyle.BackgroundObject.FillStyle == FillStyle.Color)
							BaseChartStyle.BackgroundObject.FillObject.BackColor = oldColor;
					}

				}
			}
			else if(IsView3D())
			{
				if(isNotIgnorChartType(BaseChartStyle.ChartType))
				{
					if(WebMode)
					{
						if(BaseChartStyle.BackgroundObject.FillObjectWeb.BackColor == Color.Transparent && BaseChartStyle.BackgroundObject.FillStyle == FillStyle.Color)
							BaseChartStyle.BackgroundObject.FillObjectWeb.BackColor = oldColor;
					}
					else
					{
						if(BaseChartStyle.BackgroundObject.FillObject.BackColor == Color.Transparent && BaseChartStyle.BackgroundObject.FillStyle == FillStyle.Color)
							BaseChartStyle.BackgroundObject.FillObject.BackColor = oldColor;
					}

				}
			}
			else if(IsView2D())
			{
				if(WebMode)
				{
					if(BaseChartStyle.BackgroundObject.FillObjectWeb.BackColor == oldColor && BaseChartStyle.BackgroundObject.FillStyle == FillStyle.Color)
						BaseChartStyle.BackgroundObject.FillObjectWeb.BackColor = Color.Transparent;
				}
				else
				{
					if(BaseChartStyle.BackgroundObject.FillObject.BackColor == oldColor && BaseChartStyle.BackgroundObject.FillStyle == FillStyle.Color)
						BaseChartStyle.BackgroundObject.FillObject.BackColor = Color.Transparent;
				}
			}
		}

		#region Operation
		protected override void OnKeyDown(KeyEventArgs e)
		{
			base.OnKeyDown(e);
			ChartKeyDown(e);
		}

		internal void ChartKeyDown(KeyEventArgs e)
		{
			// Key input is ignored between BeginInit and EndInit.
			if(InitState) return;
			
			KeyboardCheck3DRotate(e);
		}

		protected override void OnKeyUp(KeyEventArgs e)
		{
			base.OnKeyUp(e);
			ChartKeyUp(e);
		}

		internal void ChartKeyUp(KeyEventArgs e)
		{
			if(InitState) return;
			
			KeyboardReset();
		}

		private void KeyboardCheck3DRotate(KeyEventArgs e)
		{
			if(IsReal3D(BaseChartStyle.View))
			{
				// && binds tighter than ||, so Hold is set when KeyControl is Alt and Alt is down,
				// or when the pressed key equals KeyControl; this applies only in Real3D.
				if ( Real3DView.KeyControl == Keys.Alt && e.Alt || Real3DView.KeyControl == e.KeyCode)
					if( keyState != KeyState.Hold )
						keyState = KeyState.Hold;
			}
		}

		private void KeyboardReset()
		{
			this.keyState = KeyState.Normal;
		}

		protected override void OnMouseDown(MouseEventArgs e)
		{
			base.OnMouseDown(e);
			ChartMouseDown(e);
		}

		internal void ChartMouseDown(MouseEventArgs e)
		{
			// Left clicks may rotate the 3D view. On the desktop they then offer the click to the
			// scrollbars, to the guide line when focus is enabled and the click is inside the
			// plot, to hit testing when DataPointClicked has subscribers, and to the tooltip
			// unless the guide line took the click. A redraw is requested when any part consumed
			// it. A right click outside Real3D resets the focus.
			if(IsChartDesignMode) return;
				
			if(e.Button == MouseButtons.Left)
			{
				MouseRotate3D(e);

				if(!this.WebMode)
				{
					bool XresizingMouseDown = false;
					bool YresizingMouseDown = false;
					bool guideLineMouseDown = false;

					if(XAxisStyle.ScrollBar.Visible)
						XresizingMouseDown =XAxisStyle.ScrollBar.MouseDown(this,e);
					if(YAxisStyle.ScrollBar.Visible)
						YresizingMouseDown =YAxisStyle.ScrollBar.MouseDown(this,e);
					
					if(InternalDrawableArea.Contains(e.X,e.Y))
						if(BaseChartStyle.Focus.X || BaseChartStyle.Focus.Y)
							guideLineMouseDown = GuideLine.MouseDown(this, e);

					if(DataPointClicked != null)
						HitTest(e.X,e.Y);

					if(tooltip.Active || this.ToolTip.HighLightDataPoint)
						if(!guideLineMouseDown && mouseState == MouseState.Normal)
							tooltip.MouseAction(this,e);

					if (IsDirty(XresizingMouseDown,YresizingMouseDown, guideLineMouseDown))
						this.OnRendering();
				}
			}

			else if(e.Button == MouseButtons.Right && !IsReal3D())
			{
				ResetFocus();
			}
		}

		protected override void OnMouseMove(MouseEventArgs e)
		{
			base.OnMouseMove(e);
			ChartMouseMove(e);
		}

		internal void ChartMouseMove(MouseEventArgs e)
		{
			if(IsChartDesignMode) return;
				
			// Dragging with the left button rotates; the scrollbars, guide line and tooltip get
			// every move on the desktop.
			if(e.Button == MouseButtons.Left)
				MouseRotate3D(e);

			bool XResizingMouseDown = false;
			bool YResizingMouseDown = false;
			bool guideLineMouseDown = false;

			if (!WebMode)
			{
				if(XAxisStyle.ScrollBar.Visible)
					XResizingMouseDown =XAxisStyle.ScrollBar.MouseMove(this,e);
					
				if(YAxisStyle.ScrollBar.Visible)
					YResizingMouseDown =YAxisStyle.ScrollBar.MouseMove(this,e);

				guideLineMouseDown = GuideLine.MouseMove(this, e);

				if(tooltip.Active || this.ToolTip.HighLightDataPoint)
					if(!guideLineMouseDown && mouseState == MouseState.Normal)
						tooltip.MouseAction(this,e);

				if(IsDirty(XResizingMouseDown, YResizingMouseDown, guideLineMouseDown))
					this.OnRendering();
			}
		}

		protected override void OnMouseUp(MouseEventArgs e)
		{
			base.OnMouseUp(e);
			ChartMouseUp(e);
		}

		internal void ChartMouseUp(MouseEventArgs e)
		{
			// The mouse state is cleared first so the tooltip reacts to the next move.
			if (DesignMode) return;
				
			MouseReset();
			
			if (!WebMode)
			{
				bool XresizingMouseDown = false;
				bool YresizingMouseDown = false;
				bool guideLineMouseDown = false;

				if(XAxisStyle.ScrollBar.Visible)
					XresizingMouseDown =XAxisStyle.ScrollBar.MouseUp(this,e);
				
				if(YAxisStyle.ScrollBar.Visible)
					YresizingMouseDown =YAxisStyle.ScrollBar.MouseUp(this,e);

				guideLineMouseDown = GuideLine.MouseUp(this, e);
				
				if(IsDirty(XresizingMouseDown, YresizingMouseDown, guideLineMouseDown))
					this.OnRendering();
			}
		}

		protected override void OnMouseWheel(MouseEventArgs e)
		{
			base.OnMouseWheel(e);
			if(DesignMode)
				return;

			// The wheel is passed to the 3D rotation logic outside design mode.
			MouseRotate3D(e);
		}

		internal void ChartMouseWheel(MouseEventArgs e)
		{
			if(DesignMode)
				return;

			// Same as OnMouseWheel, for callers outside the control's own events.
			MouseRotate3D(e);
		}
		#endregion Operation

		/// <summary>
		/// True when any flag is set; an empty list gives false.
		/// </summary>
		private bool IsDirty(params bool[] flags)
		{
			for(int i = 0; i < flags.Length; i ++)
				if(flags[i])
					return true;

			return false;
		}

		private void MouseReset()
		{
			mouseState = MouseState.Normal;
		}		

		#region Event Range

		private void XAxisInvalidated(object sender, System.EventArgs e)
		{
			// Axis invalidation is treated as a style change, so the legend refreshes and
			// ElementStyleChanged fires.
			BaseChart_StyleChanged(sender, e);
		}

		private void YAxisInvalidated(object sender, System.EventArgs e)
		{
			BaseChart_StyleChanged(sender, e);
		}

		private void ZAxisInvalidated(object sender, System.EventArgs e)
		{
			BaseChart_StyleChanged(sender, e);
		}

		protected virtual void OnDataPointVisibleChanged(object sender, System.EventArgs e)
		{
			WriteLog( " (BaseChart) OnDataPointVisibleChanged " );
		}

		/// <summary>
		/// Raised after every DataRangeManager call, also when the range itself did not change.
		/// </summary>
		protected virtual void OnDataRangeChanged()
		{
			WriteLog( " (BaseChart) Fire OnDataRangeChanged " );
			if(DataRangeChanged != null)
				DataRangeChanged(this,EventArgs.Empty);
		}

		private void BaseChart_GuideLineResetChanged(object sender, System.EventArgs e)
		{
			WriteLog( " ( BaseChart ) GuideLine Reset" );
			// A guide-line reset clears the focus exactly like a right click.
			ResetFocus();
		}

		private void BaseChart_GuidLineStyleChanged(object sender, System.EventArgs e)
		{
			// The guide line that changed becomes the chart's guide line before the redraw
			// request.
			this.guideLine = (GuideLine)sender;
			OnRendering();
		}

		private void BaseChart_GuideLineFocusChanged(object sender ,GuideLineEventArgs gle)
		{
			// The event's world value must be a RectangleF; each enabled focus direction sets
			// scrollbar focus on its axis.
			if(BaseChartStyle.Focus.X)	
				SetFocusOnAxisX((RectangleF)gle.WorldValue);

			if(BaseChartStyle.Focus.Y)
				SetFocusOnAxisY((RectangleF)gle.WorldValue);
		}

		protected virtual void BaseChart_PaletteValueChanged( object sender, System.EventArgs e )
		{
			OnRendering();
		}

		public virtual void BaseChart_PaletteChanged(object sender, System.EventArgs e)
		{
			// The sender, the style whose palette changed, becomes the chart's Style; legends are
			// refreshed before the redraw request.
			this.Style = (ElementStyle) sender;
			InvalidateLegend();
			OnRendering();
		}

		private void BaseChart_StyleChanged(object sender, EventArgs e)
		{
			MDebug.Log("( BaseChart ) ChartStyle Changed");
			// The legend is refreshed and a redraw requested before subscribers hear of the
			// change.
			InvalidateLegend();
			OnRendering();
			if(ElementStyleChanged != null)
				ElementStyleChanged(this,e);
		}

		/// <summary>
		/// Ignored until a plot exists. Moving to View2D or View3D from a Graphics3D first restores
		/// the axes to the original range, then builds a Graphics2D on the last layout with the
		/// current range as its world bound. Moving to Real3D builds a Graphics3D with the current
		/// view transform and prepares its axes. The background colour is adjusted and
		/// ChartViewChanged raised afterwards, but no redraw is requested here.
		/// </summary>
		private void BaseChart_PlotChanged(object sender, EventArgs e)
		{
			WriteLog( " (BaseChart) BaseChart_PlotChanged "  + BaseChartStyle.View.ToString());
			if(plot == null) return;
			switch(BaseChartStyle.View)
			{
				case ChartViews.View2D:
				{	
					if(this.plot.GetType() != typeof(Graphics2D))
					{
						if(this.plot.GetType() == typeof(Graphics3D))
							PreAxis2D(oldOrigin2DBound);

						Plot = new Graphics2D(Rectangle.Round(this.InternalDrawableArea));
						UpdateViewport();
						Plot.WorldBound = CurrentDataRange;
						((Graphics2D) this.Plot).Transform = GraphicsUtil.ViewTransformMatrix2D(0,0,new PointF(0,0),0);
					}
					CheckBackColorViewer(ChartViews.View2D);
					break;
				}
				case ChartViews.View3D:
				{	
					if(this.plot.GetType() != typeof(Graphics2D))
					{
						if(this.plot.GetType() == typeof(Graphics3D))
							PreAxis2D(oldOrigin2DBound);

						plot = new Graphics2D(Rectangle.Round(this.InternalDrawableArea));
						UpdateViewport();
						plot.WorldBound = CurrentDataRange;
						((Graphics2D) this.Plot).Transform = GraphicsUtil.ViewTransformMatrix2D(0,0,new PointF(0,0),0);
					}

					CheckBackColorViewer(ChartViews.View3D);
					break;
				}
				case ChartViews.Real3D:
					if(plot.GetType() != typeof(Graphics3D))
					{
						plot = new Graphics3D(Rectangle.Round(this.InternalDrawableArea));
						((Graphics3D) plot).Transform=GraphicsUtil.ViewTransformMatrix3D(Coordinate.Spherical,GraphicsUtil.ToRadians(real3DView.Horizontal_Rotate),GraphicsUtil.ToRadians(180 - real3DView.Vertical_Rotate),real3DView.z,real3DLength, real3DView.RealCamera);
						((Graphics3D) plot).FixBound = true;
					
						PreAxis3D();
					}

					CheckBackColorViewer(ChartViews.Real3D);
					break;
				default:

					if(plot.GetType() != typeof(Graphics2D))
					{
						// This branch reads DrawableArea, which lays out again, while the named
						// views use the last layout.
						plot = new Graphics2D(Rectangle.Round(DrawableArea));
						plot.WorldBound = CurrentDataRange;
						((Graphics2D) this.Plot).Transform = GraphicsUtil.ViewTransformMatrix2D(0,0,new PointF(0,0),0);
					}

					break;
			}
			OnChartViewChanged(new ChartViewEventArgs(BaseChartStyle.View));
		}
		#region ScrollBar

		/// <summary>
		/// Acts only when the bar becomes visible. Limits come from the original range, with one
		/// extra unit when FitBorder is off: an original range of 0 to 9.2 gives Maximum 10, or 11
		/// without FitBorder.
		/// </summary>
		protected virtual void BaseChart_X_ScrollBarVisibleChanged(object sender, EventArgs e)
		{
			if(XAxisStyle.ScrollBar.Visible)
			{
				int offset = 0;
				if(!XAxisStyle.FitBorder)
					offset = 1;

				XAxisStyle.ScrollBar.Minimum = (int) this.OriginalDataRange.Left;
				XAxisStyle.ScrollBar.Maximum = (int) Math.Ceiling(this.OriginalDataRange.Right) + offset;
				XAxisStyle.ScrollBar.LargeChange = 3;
			}
		}

		/// <summary>
		/// Same as the X handler, using the original vertical range.
		/// </summary>
		protected virtual void BaseChart_Y_ScrollBarVisibleChanged(object sender, EventArgs e)
		{
			if(YAxisStyle.ScrollBar.Visible)
			{		
				int offset = 0;
				if(!YAxisStyle.FitBorder)
					offset = 1;

				YAxisStyle.ScrollBar.Minimum = (int) OriginalDataRange.Top;
				YAxisStyle.ScrollBar.Maximum = (int)Math.Ceiling(OriginalDataRange.Bottom) + offset;
				YAxisStyle.ScrollBar.LargeChange = 3;
			}
		}

		/// <summary>
		/// Hides the bar, sets its limits to the original range without the border offset, and
		/// moves the X axis back to the original extent.
		/// </summary>
		protected virtual void BaseChart_X_ScrollBarResetChanged(object sender, System.EventArgs e)
		{
			XAxisStyle.ScrollBar.Visible = false;

			XAxisStyle.ScrollBar.Minimum = (int) OriginalDataRange.Left;
			XAxisStyle.ScrollBar.Maximum = (int)Math.Ceiling(OriginalDataRange.Right);

			XAxisStyle.ScrollBar.LargeChange = 2;
			XAxisStyle.ScrollBar.Value = 0;

			XAxis.SetAxisDataRange(OriginalDataRange.Left,OriginalDataRange.Right);
		}

		/// <summary>
		/// Hides the bar and resets its limits and value; the axis range itself is not changed
		/// here.
		/// </summary>
		protected virtual void BaseChart_Y_ScrollBarResetChanged(object sender, System.EventArgs e)
		{
			YAxisStyle.ScrollBar.Visible = false;

			YAxisStyle.ScrollBar.Minimum = (int) OriginalDataRange.Top;
			YAxisStyle.ScrollBar.Maximum = (int) Math.Ceiling(OriginalDataRange.Bottom);

			YAxisStyle.ScrollBar.LargeChange = 3;
			YAxisStyle.ScrollBar.Value = 0;
		}

		/// <summary>
		/// The window starts at the bar value, falling back to the current left edge when the value
		/// lies below the original range. It spans 1.5 times LargeChange, capped at the original
		/// right edge plus the border offset: value 4, LargeChange 4 and an original range of 0 to
		/// 20 give 4 to 10; value 16 would reach 22 and is capped at 20.
		/// </summary>
		protected virtual void BaseChart_X_ScrollBarValueChanged(object sender, EventArgs e)
		{
			float min = XAxisStyle.ScrollBar.Value;

			if( min < OriginalDataRange.Left )
				min = currentDataRange.Left;

			float max;
			int offset = 0;
			if(!XAxisStyle.FitBorder)
				offset = 1;

			if(XAxisStyle.ScrollBar.Value + XAxisStyle.ScrollBar.LargeChange * 1.5f <= OriginalDataRange.Right + offset)
				max = XAxisStyle.ScrollBar.Value + XAxisStyle.ScrollBar.LargeChange * 1.5f;
			else
				max  = OriginalDataRange.Right + offset;

			WriteLog(" (BaseChart) X ScrollBar Value changed Min = " + min.ToString() + ", Max = " + max.ToString() + originalDataRange.ToString());
			XAxis.SetAxisDataRange(min,max);
		}

		/// <summary>
		/// Same computation as on X, along the vertical original range.
		/// </summary>
		protected virtual void BaseChart_Y_ScrollBarValueChanged(object sender, EventArgs e)
		{
			float min = YAxisStyle.ScrollBar.Value;
			
			if( min < OriginalDataRange.Top )
				min = currentDataRange.Top;

			float max;
			int offset = 0;

			if(!YAxisStyle.FitBorder)
				offset = 1;
			
			if(YAxisStyle.ScrollBar.Value + YAxisStyle.ScrollBar.LargeChange * 1.5f <= OriginalDataRange.Bottom + offset)
				max = YAxisStyle.ScrollBar.Value + YAxisStyle.ScrollBar.LargeChange * 1.5f;
			else
				max  = OriginalDataRange.Bottom + offset;

			WriteLog(" (BaseChart) Y ScrollBar Value changed Min = " + min.ToString() + ", Max = " + max.ToString() + originalDataRange.ToString());
			YAxis.SetAxisDataRange(min,max);
		}
		#endregion ScrollBar
		
		/// <summary>
		/// Plot inversion follows the X axis style, and the Y axis is told so it can place itself
		/// opposite.
		/// </summary>
		protected virtual void BaseChart_X_PositionChanged(object sender, System.EventArgs e)
		{
			WriteLog( " (BaseChart) BaseChart_X_PositionChanged ");
			Plot.HorizontalInvert = XAxisStyle.Inverted;
			
			this.YAxis.OpppositeAxisInverted = XAxisStyle.Inverted;
					
			OnRendering();
		}

		/// <summary>
		/// Plot inversion follows the Y axis style, and the X axis is told.
		/// </summary>
		protected virtual void BaseChart_Y_PositionChanged(object sender, System.EventArgs e)
		{
			WriteLog( " (BaseChart) BaseChart_Y_PositionChanged ");
			Plot.VerticalInvert = YAxisStyle.Inverted;
			
			XAxis.OpppositeAxisInverted = YAxisStyle.Inverted;
			
			OnRendering();
		}

		protected virtual void BaseChart_DataPointLabelStyleChanged( object sender, System.EventArgs e )
		{
			OnRendering();
		}

		private void BaseChart_Real3DViewChanged(object sender, System.EventArgs e)
		{
			WriteLog("(BaseChart) BaseChart_Real3DViewChanged");
			Real3DTransformChanged();
		}

		/// <summary>
		/// Only a Real3D chart rebuilds its transform, from the current rotation, depth, length and
		/// camera; other views just request a redraw.
		/// </summary>
		private void Real3DTransformChanged()
		{
			WriteLog(" (BaseChart) Real3DTransformChanged Real3D :" + IsReal3D().ToString());
			if(IsReal3D())
				((Graphics3D) Plot).Transform=GraphicsUtil.ViewTransformMatrix3D(Coordinate.Spherical,GraphicsUtil.ToRadians(real3DView.Horizontal_Rotate),GraphicsUtil.ToRadians(180 - real3DView.Vertical_Rotate),real3DView.z,real3DLength, real3DView.RealCamera);
			
			OnRendering();
		}

		protected virtual void OnChartViewChanged(ChartViewEventArgs vea)
		{
			if(ChartViewChanged != null)
				ChartViewChanged(this,vea);
		}

		protected virtual void OnAxisXFitBorderChanged(object sender, System.EventArgs e)
		{}

		protected virtual void OnAxisYFitBorderChanged(object sender, System.EventArgs e)
		{}

		/// <summary>
		/// Does nothing when ChartRendering has no subscribers.
		/// </summary>
		private void OnRendering()
		{
			if(ChartRendering != null)
				ChartRendering(this, EventArgs.Empty);
		}
		#endregion

		#region chartHitTest
		/// <summary>
		/// Only clicks inside the plot viewport are tested. Every region containing the point
		/// raises DataPointClicked, so overlapping regions fire once each.
		/// </summary>
		private void HitTest(int x, int y)
		{
			//this component inside plot Area
			int i;
			if(plot.ViewportBound.Contains(x,y))
			{
				i = 0;
				for(;i < chartHitTest.Count;i++)
				{
					if(chartHitTest[i].HitTest(new Point(x,y)))
						OnChartDataPointClicked(new HitTestEventArgs(chartHitTest[i]));
				}
			}
		}

		protected void OnChartDataPointClicked(HitTestEventArgs hte)
		{
			if(DataPointClicked != null)
				DataPointClicked(this,hte);
		}

		/// <summary>
		/// Marks designer initialisation: resizes skip layout and key input is ignored until
		/// EndInit.
		/// </summary>
		public virtual void BeginInit()
		{
			init = true;
			initState = true;
		}

		public virtual void EndInit()
		{
			init = false;
			initState = false;
		}

		protected bool InitState
		{
			get { return initState; }
		}

		/// <summary>
		/// Clears both initialisation flags, as EndInit does.
		/// </summary>
		public void InitializeRuntimeControl()
		{
			init =  false;
			initState = false;
		}

		protected bool IsChartDesignMode
		{
			// True only when the control is sited in a designer; without a site it is false.
			get{return this.Site != null && this.Site.DesignMode;}
		}

		/// <summary>
		/// Centres bold dark-red text over the whole client area.
		/// </summary>
		protected void DrawUserNotifyText(Graphics g, string text)
		{
			StringFormat sf = new StringFormat();
			sf.Alignment = StringAlignment.Center;
			sf.LineAlignment = StringAlignment.Center;

			g.DrawString(text,new Font("Tahoma",10,FontStyle.Bold),Brushes.DarkRed,this.ClientRectangle,sf);

			sf.Dispose();
		}
		#endregion chartHitTest

		/// <summary>
		/// Debug overlay in the bottom-left corner with the counts of data points and tooltip
		/// regions.
		/// </summary>
		internal void DrawToolTipInformation(Graphics g)
		{
			StringFormat sf = new StringFormat();
			sf.Alignment = StringAlignment.Near;
			sf.LineAlignment = StringAlignment.Far;

			string info = 
				"DataPointLabel Count : " + 
				this.DataPointLabel.Count.ToString()+"\n" +
				" ToolTip Count : "+
				this.ToolTip.Count.ToString();

			g.DrawString(info,
				new Font("Tahoma",8),
				Brushes.DarkGray,
				this.ClientRectangle,
				sf);
			sf.Dispose();
		}

		/// <summary>
		/// Debug overlay at the top centre with the plot's text description.
		/// </summary>
		internal void DrawPlotInformation(Graphics g)
		{
			StringFormat sf = new StringFormat();
			sf.Alignment = StringAlignment.Center;
			sf.LineAlignment = StringAlignment.Near;

			string info = Plot.ToString();
			
			g.DrawString(info,
				new Font("Tahoma",8),
				Brushes.DarkGray,
				this.ClientRectangle,
				sf);
			sf.Dispose();
		}

		/// <summary>
		/// Centres the no-data text in gray over the client area.
		/// </summary>
		internal void DrawNoData(Graphics g)
		{
			StringFormat sf = new StringFormat();
			sf.Alignment = StringAlignment.Center;
			sf.LineAlignment = StringAlignment.Center;

			string info = m_sNoDataText;
									
			g.DrawString(info,
				new Font("Tahoma",8),
				Brushes.DarkGray,
				this.ClientRectangle,
				sf);
			sf.Dispose();
		}

		/// <summary>
		/// Draw the Chart infomation
		/// </summary>
		/// <param name="g"></param>
		internal void DrawDataRange(Graphics g)
		{
			// Draws the original and current ranges centred; besides the debug overlay, invalid
			// bindings draw it to a throwaway bitmap.
			StringFormat sf = new StringFormat();
			sf.Alignment = StringAlignment.Center;
			sf.LineAlignment = StringAlignment.Center;

			string info = 
				" OriginalDataRange : " +
				OriginalDataRange.ToString()+" \n" +
				" CurrentDataRange : "+
				CurrentDataRange.ToString() ;
									
			g.DrawString(info,
				new Font("Tahoma",8),
				Brushes.DarkGray,
				this.ClientRectangle,
				sf);
			sf.Dispose();
		}

		/// <summary>
		/// Debug overlay at the bottom centre with the series and category counts.
		/// </summary>
		internal void DrawSeries(Graphics g)
		{
			StringFormat sf = new StringFormat();
			sf.Alignment = StringAlignment.Center;
			sf.LineAlignment = StringAlignment.Far;

			string info = 
				"\n Series : " +
				SeriesCount+"\n" +
				" Cetagories : "+
				CategoryCount ;
			
			g.DrawString(info,
				new Font("Tahoma",8),
				Brushes.DarkGray,
				this.ClientRectangle,
				sf);
			sf.Dispose();
		}

		/// <summary>
		/// Paints the four margin rectangles with translucent white, so their placement can be
		/// checked on screen.
		/// </summary>
		private void DrawLevelSpace(Graphics g)
		{
			TestDrawAxisSpace(g,LeftSpace);
			TestDrawAxisSpace(g,RightSpace);
			TestDrawAxisSpace(g,TopSpace);
			TestDrawAxisSpace(g,BottomSpace);
		}

		private void TestDrawAxisSpace(Graphics g, RectangleF axisSpace)
		{
			SolidBrush sb = new SolidBrush(Color.FromArgb(150,Color.White));
			g.FillRectangle(sb,axisSpace);
			sb.Dispose();
		}

		/// <summary>
		/// Forwards text to MDebug.Log only while outLog is true.
		/// </summary>
		protected void WriteLog( string txt )
		{
			if( outLog )		
				MDebug.Log(txt);
		}

		#region Navigator
		protected virtual Navigator Navigator 
		{
			get
			{
				// Created on first read; derived classes can also replace it through the setter.
				if (navigator == null)
					navigator = new Navigator();
				return navigator;
			}
			set 
			{
				navigator = value;
			}
		}
		#endregion
		#region Evaluation
		internal void UnEvaluation( string txt )
		{
			// The comparison is exact and case-sensitive; only that single string clears the flag,
			// and no input sets it again.
			if( "UNLOCK_KEY_PLACEHOLDER" == txt )
				showEvaluationText = false;
		}

		/// <summary>
		/// Called after PaintChart, so the notice lies on top of the finished chart in OnPaint and
		/// Draw.
		/// </summary>
		internal void DrawEvaluationText(Graphics g)
		{
			if(showEvaluationText)
			{
				StringFormat sf = new StringFormat();
				sf.Alignment = StringAlignment.Center;
				sf.LineAlignment = StringAlignment.Center;

				string info = " Valdezo Charts .NET For  Evaluation Purposes Only.";

				g.DrawString(info,
					new Font("Tahoma",8),
					Brushes.Gray,
					this.ClientRectangle,
					sf);
			}
		}
		#endregion
	}
}
