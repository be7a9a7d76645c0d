/*
 * Holds the settings of one chart series that can be drawn as a line, bar or area, along with the
 * numeric data bound to it. Each setter stores a new value only if it differs from the current one
 * and passes its check, then calls the base OnPropertiesChanged so listeners learn of the change.
 * The private ShouldSerialize methods tell the designer to persist a type-specific setting only
 * when Chart selects that type and the value differs from its default. FillStyle and Data are
 * created on first read, and the fill object's ValueChanged event is rewired whenever it is
 * replaced, so edits inside it also raise the change notification.
 */
using System;
using System.Collections;
using System.ComponentModel;
using System.Web.UI;
using System.Xml;

using System.Drawing.Drawing2D;

using Valdezo.Glib.Design.UIEditors;
using Valdezo.Glib.Design.TypeConverters;
using Valdezo.Glib.Styles;
using Valdezo.Data;
using Valdezo.Charts.Line;
using Valdezo.Elements.Markers;


namespace Valdezo 
{
	/// <summary>
	/// ParseChildren(true) with PersistChildren(false) makes ASP.NET read nested markup elements as
	/// property values rather than as child controls.
	/// </summary>
	[TypeConverter(typeof(MultiplePropertiesTypeConverter))]
	[ParseChildren(true), PersistChildren(false)]
	public class MultipleProperties : Glib.Styles.Properties
	{
		#region Global Variables

		private string name;
		private MultipleChartType seriesChartType;
		private string mappingDataSeries;
		private bool multiColor;
		private string labelAxis;
		private string valueAxis;
		private int tension;
		private BackgroundSeriesStyle fillObject;
		private SeriesData data;
			
		private int tickness;
		private LineSeriesType lineType;
		private DashStyle dashStyle;

		private int barSpacing;
		private bool cylinder;

		private bool areaCurved;

		private bool showMarker;
		private bool markerShadow;
		private MarkerType markerType;
		private int markerSize;

		#endregion

		/// <summary>
		/// These values match the DefaultValue attributes below, so the designer treats them as
		/// unchanged; fields not set here keep their language defaults (false, 0, the enum's zero
		/// member).
		/// </summary>
		public MultipleProperties()
		{ 
			mappingDataSeries = "Auto";
			valueAxis = "Default";
			labelAxis = "Default";
			tickness = 2;
			tension = 50; 
			barSpacing = 10;
			markerSize = 10;
			markerShadow = true;
		}

		#region General Properties

		[Category("Design")]
		public string Name
		{
			get { return this.name; }
			// Unlike the axis and mapping setters, this one accepts an empty string.
			set { 
			    if (this.name != value) 
			    { 
				    this.name = value; 
				    base.OnPropertiesChanged( EventArgs.Empty ); 
			    } 
			}
		}

        [Category("Reference Axis")]
        [DefaultValue("Default")]
		[NotifyParentProperty(true)]
		public string LabelAxis
		{
			get { return this.labelAxis; }
			set { 

				// An empty string is ignored, so the previous axis name stays in place; the same
				// rule holds for ValueAxis and MapDataSeries.
				if (this.labelAxis != value && !value.Equals(string.Empty)) 
				{ 
					this.labelAxis = value; 
					base.OnPropertiesChanged( EventArgs.Empty ); 
				}
			}
		}

        [Category("Reference Axis")]
        [DefaultValue("Default")]
		[NotifyParentProperty(true)]
		public string ValueAxis
		{
			get { return this.valueAxis; }
			set { 

				if (this.valueAxis != value && !value.Equals(string.Empty)) 
				{ 
					this.valueAxis = value; 
					base.OnPropertiesChanged( EventArgs.Empty ); 
				}
			}
		}

		#endregion

		#region Chart Type

        [Category("Chart Type")]
		[RefreshProperties(RefreshProperties.Repaint)]
		[NotifyParentProperty(true)]
		public MultipleChartType Chart
		{
			get { return this.seriesChartType; }
			set { 

				// Chart decides which line, bar or area settings get serialized, and
				// RefreshProperties.Repaint makes the property grid redraw so it shows that
				// choice.
				if (this.seriesChartType != value) 
				{ 
					this.seriesChartType = value; 
					base.OnPropertiesChanged( EventArgs.Empty ); 
				}
			}
		}

		#endregion

		#region Data

		[Category("Data")]
        [DefaultValue("Auto")]
		[NotifyParentProperty(true)]
		public string MapDataSeries
		{
			get { return this.mappingDataSeries; }
			set { 

				if (this.mappingDataSeries != value && !value.Equals(string.Empty)) 
				{ 
					this.mappingDataSeries = value; 
					base.OnPropertiesChanged( EventArgs.Empty ); 
				}
			}
		}

		#endregion

		#region Series Style

        [Category("Series Style")]
        [DefaultValue(false)]
		[NotifyParentProperty(true)]
		public bool MultiColor
		{
			get { return this.multiColor; }
			set { 

				if (this.multiColor != value) 
				{ 
					this.multiColor = value; 
					base.OnPropertiesChanged( EventArgs.Empty ); 
				}
			}
		}

        [Category("Series Style")]
        [Description("The background object for fill this object.")]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
		[PersistenceMode(PersistenceMode.InnerProperty)]
		[NotifyParentProperty(true)]
		public BackgroundSeriesStyle FillStyle
		{
			get { 
				// The first read creates a style and subscribes to it, so callers never get null
				// even if a null was assigned earlier.
				if (fillObject == null) 
				{ 
					fillObject = new BackgroundSeriesStyle(); 
					fillObject.ValueChanged += new EventHandler( FillStyle_ValueChanged ); 
				}

				return fillObject;

			}
			set 
			{ 
				if (this.fillObject != value) 
				{ 
					// The handler is detached from the old object before the swap, so edits to a
					// discarded style no longer raise notifications here; a null assignment is
					// allowed and the getter rebuilds a style on the next read.
					if (this.fillObject != null) 
						this.fillObject.ValueChanged -= new EventHandler( FillStyle_ValueChanged ); 
					this.fillObject = value; 
					if (this.fillObject != null) 
						this.fillObject.ValueChanged += new EventHandler( FillStyle_ValueChanged ); 
					base.OnPropertiesChanged( EventArgs.Empty ); 
				} 
			}
		}

		[DefaultValue(50)]
        [Category("Series Style")]
		[NotifyParentProperty(true)]
		public int Tension
		{
			get { return this.tension; }
			set {

				// Only values from 0 to 100 inclusive are accepted; for example, assigning 150 is
				// silently ignored and tension stays at 50.
				if (this.tension != value && value >= 0 && value <= 100) 
				{ 
					this.tension = value; 
					base.OnPropertiesChanged( EventArgs.Empty ); 
				}
			}
		}

		#endregion

		#region Marker Properites

		[NotifyParentProperty(true)]
        [Category("Maker Properites")]
        [DefaultValue(false)]
		public bool ShowMarker
		{
			get { return this.showMarker; }
			set { 

				if (this.showMarker != value) 
				{ 
					this.showMarker = value; 
					base.OnPropertiesChanged( EventArgs.Empty ); 
				}
			}
		}

		[NotifyParentProperty(true)]
		[DefaultValue( MarkerType.Star )]
		[Category("Maker Properites")]
		public MarkerType MarkerType
		{
			get { return this.markerType; }
			set { 
				if (this.markerType != value) 
				{ 
					this.markerType = value; 
					base.OnPropertiesChanged( EventArgs.Empty ); 
				} 
			}
		}

		[Category("Maker Properites")]
		[NotifyParentProperty(true)]
		[DefaultValue(10)]
		public int MarkerSize
		{
			get { return this.markerSize; }
			set { 
				if (this.markerSize != value) 
				{ 
					this.markerSize = value; 
					base.OnPropertiesChanged( EventArgs.Empty ); 
				}
			}
		}

		[NotifyParentProperty(true)]
        [Category("Maker Properites")]
		[DefaultValue(true)]
		[RefreshProperties(RefreshProperties.Repaint)]
		public bool MarkerShadow
		{
			get { return this.markerShadow; }
			set { 

				if (this.markerShadow != value) 
				{
					this.markerShadow = value; 
					base.OnPropertiesChanged( EventArgs.Empty ); 
				}
			}	
		}

		private bool ShouldSerializeMarkerType()
		{
			// Marker settings are written out only while markers are shown, whatever their values.
			return ( this.showMarker );
		}

		private bool ShouldSerializeMarkerShadow()
		{
			// Shadow defaults to true, so it is persisted only when markers are on and the shadow
			// has been turned off.
			return ( this.showMarker && !this.markerShadow);
		}

		private bool ShouldSerializeMarkerSize()
		{
			return ( this.showMarker && this.markerSize != 10);
		}
		
		#endregion
		
		#region Serie Line Style

        [Category("Series Line Style")]
        [DefaultValue(DashStyle.Solid)]
		[Description("The style used for dashed lines drawn with this Serie.")]
		[NotifyParentProperty(true)]
		// Uses the DashStyleEditor instead of the default DashStyleConterter
		[Editor(typeof(DashStyleEditor), typeof(System.Drawing.Design.UITypeEditor))]
		public DashStyle DashStyle
		{
			get { return this.dashStyle; }
			set { 

				// DashStyle.Custom is rejected, so this property only holds the predefined dash
				// patterns.
				if (this.dashStyle != value && value != DashStyle.Custom) 
				{ 
					this.dashStyle = value; 
					base.OnPropertiesChanged( EventArgs.Empty ); 
				}
			}
		}

		[Category("Series Line Style")]
		[DefaultValue(2)]
		[NotifyParentProperty(true)]
		public int Tickness
		{
			get { return this.tickness; }
			set { 
				// Negative widths are ignored, but zero is accepted.
				if (this.tickness != value && value >= 0) 
				{ 
					this.tickness = value; 
					base.OnPropertiesChanged( EventArgs.Empty ); 
				}
			}
		}

        [Category("Series Line Style")]
        [DefaultValue(LineSeriesType.Line)]
		[NotifyParentProperty(true)]
		public LineSeriesType LineType
		{
			get { return this.lineType; }
			set { 

				if (this.lineType != value) 
				{ 
					this.lineType = value; 
					base.OnPropertiesChanged( EventArgs.Empty ); 
				}
			}
		}

		private bool ShouldSerializeDashStyle()
		{
			// Line settings are persisted only for Line charts; for example, a Bar series with
			// tickness 5 writes no Tickness value.
			return ( this.Chart == MultipleChartType.Line && this.dashStyle != DashStyle.Solid );
		}

		private bool ShouldSerializeLineType()
		{
			return ( this.Chart == MultipleChartType.Line && this.lineType != LineSeriesType.Line );
		}

		private bool ShouldSerializeTickness()
		{
			return ( this.Chart == MultipleChartType.Line && this.tickness != 2 );
		}
			
		#endregion

		#region Serie Bar Style
		
        [Category("Series Bar Style")]
        [DefaultValue(false)]
		[NotifyParentProperty(true)]
		public bool CylinderBar
		{
			get { return this.cylinder; }
			set { 

				if (this.cylinder != value) 
				{ 
					this.cylinder = value; 
					base.OnPropertiesChanged( EventArgs.Empty ); 
				}
			}
		}

        [Category("Series Bar Style")]
		[NotifyParentProperty(true)]
		[DefaultValue(10)]
		public int BarSpacing
		{
			get { return this.barSpacing; }
			set { 

				// Spacing is limited to 0 through 100 inclusive; out-of-range values leave the old
				// spacing in place.
				if (this.barSpacing != value && value >= 0 && value <= 100) 
				{ 
					this.barSpacing = value; 
					base.OnPropertiesChanged( EventArgs.Empty ); 
				}
			}
		}

		private bool ShouldSerializeCylinderBar()
		{
			// CylinderBar is persisted only for Bar charts, and only when it is true.
			return ( this.Chart == MultipleChartType.Bar && this.cylinder == true );
		}

		private bool ShouldSerializeBarSpacing()
		{
			return ( this.Chart == MultipleChartType.Bar && this.barSpacing != 10 );
		}
			
		#endregion

		#region Serie Area Style
		
        [Category("Series Area Style")]
        [DefaultValue(false)]
		[NotifyParentProperty(true)]
		public bool CurvedArea
		{
			get { return this.areaCurved; }
			set { 

				if (this.areaCurved != value) 
				{ 
					this.areaCurved = value; 
					base.OnPropertiesChanged( EventArgs.Empty ); 
				}
			}
		}

		private bool ShouldSerializeCurvedArea()
		{
			// CurvedArea is persisted only for Area charts, and only when it is true.
			return ( this.Chart == MultipleChartType.Area && this.areaCurved == true );
		}
			
		#endregion

		#region BindData

		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		[Browsable (false)]
		internal object[] InnerData
		{
			get
			{
				// Callers get null both when no data is bound and when copying the inner array
				// throws, so they must treat null as meaning there are no values.
				if (Data.Count == 0)
					return null;

				try
				{
					return (Data.InnerArray.ToArray());
				}
				catch
				{
					return null;
				}
			}
		}

		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		[Browsable (false)]
		public SeriesData Data
		{
			get 
			{ 
				// There is no setter, so the collection is created here once and then filled only
				// through BindData or Data itself.
				if (this.data == null)
					data = new SeriesData ();

				return this.data; 
			}
		}

		public void BindData ( double[] values)
		{
			// Existing data is not cleared first, so each call passes its values to the same
			// collection.
			Data.AddRange ( values );
		}

		public void BindData ( System.Collections.ICollection c )
		{
			Data.AddRange ( c );
		}
		
		#endregion

		#region Events

		private void FillStyle_ValueChanged(object sender, EventArgs e)
		{
			// The sender is stored back into fillObject, and the same EventArgs are forwarded to
			// the base notification.
			this.fillObject = (BackgroundSeriesStyle) sender;
			base.OnPropertiesChanged( e );
		}

		#endregion

        public override string ToString() {
            // For example, Name "Sales" with Chart Bar gives "Sales (Bar)"; a null Name gives "
            // (Bar)" because string concatenation treats null as empty.
            return Name + " (" + this.Chart.ToString() + ")";
        }

        public override IDictionary GenerateXmlStyle() {
            // Only the base XmlName and this runtime type are recorded; none of the series
            // settings above go into the dictionary.
            IDictionary hash = new System.Collections.Hashtable();

            hash.Add("Name", XmlName);
            hash.Add("Type", GetType());

            return hash;
        }

        public override bool RetrieveXmlStyle(System.Xml.XmlNode xmlDoc) {
            // The node is not read, so this always returns true and leaves every property as it
            // was.
            try {

                return true;
            }
            catch {
                return false;
            }
        }
	}
}
