/*
 * Holds the drawing options for a line chart, including dash, cap, join, thickness, curve tension,
 * series type, stacking and per-series styles, and exposes them to designers through attributes.
 * Every setter raises PropertiesChanged only when the stored value actually changes, so assigning
 * the same value is silent. Stacked also raises StackedChanged, which the chart uses to recompute
 * its axis range. Per-series styles are generated from the shared settings whenever Series is on
 * and NumSeries differs from the collection count. The same settings can be written to and read
 * back from an XML style.
 */
using System;
using System.Collections;
using System.ComponentModel;
using System.Drawing.Design;
using System.Drawing.Drawing2D;
using Valdezo.Glib.Design;
using Valdezo.Glib.Design.UIEditors;
using Valdezo.Glib.Styles;
using System.Web.UI;
using Valdezo.Elements.Markers;
using System.ComponentModel.Design;

namespace Valdezo.Charts.Line
{
	/// <summary>
	///  The LineProperties class enables you to set the style of LineChart in code
	///  or in-place on the IDE using the LineChart Designer.
	/// </summary>
	public class LineProperties : Properties
	{
		private DashStyle dashStyle;
		private LineCap endCapStyle;
		private LineJoin lineJoin;
		private int thickness;
		private bool series;
		private bool stacked;
		private int nSeries;
		private bool multiMarker;
		private int tension;
		private LineSeriesType seriesType;
		private LineSeriesStyleCollection seriesCollection;
		/// <summary>
		/// Excluded from serialization, so it is not persisted with the rest of the object.
		/// </summary>
		[NonSerialized]
		internal ArrayList seriesArrayList;

		public LineProperties() 
		{
			seriesArrayList = new ArrayList();
			thickness = 2;
			multiMarker = true;
			tension = 50;
		}
		
		/// <summary>
		/// Copies each value through its public setter, so change events fire for values that
		/// differ. Any exception during the copy is swallowed and reported as false, after the
		/// earlier values have already been applied.
		/// </summary>
		public bool Clone(LineProperties lineProperties) 
		{
			try 
			{
				DashStyle = lineProperties.DashStyle;
				EndCapStyle = lineProperties.EndCapStyle;
				LineJoin = lineProperties.LineJoin;
				MultiMarker = lineProperties.MultiMarker;
				LineSeriesType = lineProperties.LineSeriesType;
				Stacked = lineProperties.Stacked;
				Tension = lineProperties.Tension;
				Thickness = lineProperties.Thickness;
				Series = lineProperties.Series;
				SeriesStyle.AddRange((LineSeriesStyle[])lineProperties.SeriesStyle.InnerArray.ToArray());
				return true;
			} catch 
			{
				return false;
			}
		}

		/// <summary>
		/// Determines whether the series drawing style.
		/// </summary>
		[
        NotifyParentProperty(true),
		DefaultValue(LineSeriesType.Line),
		Description("Determines whether the series drawing style.")
		]
		public virtual LineSeriesType LineSeriesType 
		{
			get { return seriesType; }
			set 
			{
				if(seriesType != value) 
				{
					seriesType = value;
					OnPropertiesChanged(EventArgs.Empty);
				}
			}
		}

		/// <summary>
		/// Determines whether the Maker.
		/// </summary>
		[NotifyParentProperty(true),
		DefaultValue(true),
		Description("Determines whether the Maker.")]
		public virtual bool MultiMarker 
		{
			get { return multiMarker; }
			set 
			{
				if(multiMarker != value) 
				{
					multiMarker = value;
					OnPropertiesChanged(EventArgs.Empty);
				}
			}
		}

		/// <summary>
		/// Determines whether the multi styles or single.
		/// </summary>
		[
		DefaultValue(false),
		Description("Determines whether the multi styles or single."),
		NotifyParentProperty(true)
		]
		public virtual bool Series 
		{
			get { return series; }
			set 
			{
				if(series != value) 
				{
					series = value;
					// Turning Series on builds one style per series when the collection is missing
					// or has the wrong size; turning it off clears the collection through
					// MakeSeriesStyle.
					if(seriesCollection == null || seriesCollection.Count != NumSeries) MakeSeriesStyle();
					OnPropertiesChanged(EventArgs.Empty);
				}
			}
		}

		/// <summary>
		/// Specifies the tension of the curve.
		/// </summary>
		[NotifyParentProperty(true),
		DefaultValue(50),
		Description("Specifies the tension of the curve.")
		]
		public virtual int Tension 
		{
			get { return tension; }
			set 
			{
				// Values outside 0 to 100 are ignored without error, keeping the old tension.
				if(tension != value && value >= 0 && value <= 100) 
				{
					tension = value;
					OnPropertiesChanged(EventArgs.Empty);
				}
			}
		}

		/// <summary>
		/// Determines whether the Serie Style stacked.
		/// </summary>
		[NotifyParentProperty(true),
		DefaultValue(false),
		Description("Determines whether the Serie Style stacked.")]
		public virtual bool Stacked 
		{
			get { return stacked;}
			set 
			{
				if(stacked != value) 
				{
					stacked = value;
					// StackedChanged is raised before PropertiesChanged, so listeners on stacking
					// update before general repaint listeners run.
					OnStackedChanged(EventArgs.Empty);
					OnPropertiesChanged(EventArgs.Empty);
				}
			}
		}
		
		/// <summary>
		/// The style used for dashed lines drawn with this Serie.
		/// </summary>
		[
        NotifyParentProperty(true),
		DefaultValue(DashStyle.Solid),
		Description("The style used for dashed lines drawn with this Serie."),
		Editor(typeof(DashStyleEditor), typeof(UITypeEditor))
		]
		public virtual DashStyle DashStyle 
		{ 
			get { return dashStyle; }
			set 
			{
				// DashStyle.Custom is rejected silently, because only preset dash patterns can be
				// stored.
				if(dashStyle != value && value != DashStyle.Custom) 
				{
					dashStyle = value;
					OnPropertiesChanged(EventArgs.Empty);
				}
			}
		}

		/// <summary>
		/// the cap style used at the end of lines drawn with this Serie.
		/// </summary>
		[
		DefaultValue(LineCap.Flat),
		Description("the cap style used at the end of lines drawn with this Serie."),
        NotifyParentProperty(true),
		Editor(typeof(EndCapStyleEditor), typeof(UITypeEditor))
		]
		public virtual LineCap EndCapStyle 
		{ 
			get { return endCapStyle; } 
			set 
			{
				if(endCapStyle != value) 
				{
					endCapStyle = value;
					OnPropertiesChanged(EventArgs.Empty);
				}
			}
		}

		/// <summary>
		/// the join style for the ends of two consecutive lines drawn with this Serie.
		/// </summary>
		[
		DefaultValue(LineJoin.Miter),
		Description("the join style for the ends of two consecutive lines drawn with this Serie."),
        NotifyParentProperty(true)
		]
		public virtual LineJoin LineJoin 
		{ 
			get { return lineJoin; } 
			set 
			{
				if(lineJoin != value) 
				{
					lineJoin = value;
					OnPropertiesChanged(EventArgs.Empty);
				}
			}
		}
		
		/// <summary>
		/// the width of this Serie.
		/// </summary>
		[
		DefaultValue(2),
		Description("the width of this Serie."),
        NotifyParentProperty(true)
		]
		public virtual int Thickness 
		{
			get { return thickness; } 
			set 
			{
				if(thickness != value) 
				{
					thickness = value;
					OnPropertiesChanged(EventArgs.Empty);
				}
			}
		}

		/// <summary>
		/// Series style to this serie.
		/// </summary>
		[PersistenceMode(PersistenceMode.InnerProperty),
		DesignerSerializationVisibility(DesignerSerializationVisibility.Content),
		Editor(typeof(CollectionEditor), typeof(UITypeEditor)),
        NotifyParentProperty(true)
		]
		public virtual LineSeriesStyleCollection SeriesStyle 
		{
			get 
			{
				// The collection is created lazily on first access, so reading SeriesStyle never
				// returns null even after MakeSeriesStyle has reset it.
				if(seriesCollection == null) seriesCollection = CreateSeriesCollection();
				return seriesCollection;
			}
		}

		private LineSeriesStyleCollection CreateSeriesCollection() 
		{
			return new LineSeriesStyleCollection(this);
		}

		[
		Browsable(false),
		DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden),
		RefreshProperties(RefreshProperties.Repaint)
		]
		internal int NumSeries 
		{
			get { return nSeries;}
			set 
			{
				// Zero is ignored, so the series count never drops to zero through this setter.
				if(nSeries != value && value != 0) 
				{
					nSeries = value;
					if(seriesCollection == null || seriesCollection.Count != value) MakeSeriesStyle();
				}
			}
		}

		private void MakeSeriesStyle() 
		{
			// Generate some default series style choices in the designer if multi is checked
			String[] markerNames = Enum.GetNames(typeof(MarkerType));
			int numMarkers = markerNames.Length;
			// Each generated style copies the current shared line settings. Markers are assigned
			// by cycling through the MarkerType names by index, wrapping back to the first name
			// once every name has been used. Each style's ValueChanged is forwarded as
			// PropertiesChanged.
			if(series) 
			{
				LineSeriesStyle[] styles = new LineSeriesStyle[nSeries];
				for(int i=0; i<nSeries; i++) 
				{
					styles[i] = new LineSeriesStyle();
					styles[i].DashStyle = dashStyle;
					styles[i].EndCapStyle = endCapStyle;
					styles[i].LineJoin = lineJoin;
					styles[i].Thickness = thickness;
					styles[i].MarkerType = (MarkerType)Enum.Parse(typeof(MarkerType), markerNames[i % numMarkers]);
					styles[i].ValueChanged += new EventHandler(LineProperties_ItemChanged);
				}
				SeriesStyle.Clear();
				SeriesStyle.AddRange(styles);
			} else seriesCollection = null;
		}
		
        private void LineProperties_ItemChanged(object sender, EventArgs e) 
		{
			OnPropertiesChanged(e);
		}
		
		private void DefaultProp_SereisStyleValueChanged(object sender, EventArgs e) 
		{
			OnPropertiesChanged(EventArgs.Empty);
		}
		
		/// <summary>
		/// Follows the designer's ShouldSerialize naming pattern, so the series styles are
		/// persisted only while Series is on.
		/// </summary>
		protected bool ShouldSerializeSeriesStyle() 
		{
			return series;
		}

		public override void Reset() 
		{
			thickness = 2;
			lineJoin = LineJoin.Miter;
			dashStyle = DashStyle.Solid;
			// EndCapStyle and Stacked go through their setters, so they can raise change events,
			// including StackedChanged. The other values are written to fields directly and raise
			// nothing.
			EndCapStyle = LineCap.Flat;
			Stacked = false;
			multiMarker = true;
			tension = 50;
			series = false;
			seriesType = LineSeriesType.Line;
		}

		public override IDictionary GenerateXmlStyle() 
		{
			Hashtable hashTable = new Hashtable();
			// Name and Type are written for identification, but RetrieveXmlStyle does not read
			// them back.
			hashTable.Add("Name", XmlName);
			hashTable.Add("Type", this.GetType());
			hashTable.Add("DashStyle", DashStyle);
			hashTable.Add("EndCapStyle", EndCapStyle);
			hashTable.Add("LineJoin", LineJoin);
			hashTable.Add("LineSeriesType", LineSeriesType);
			hashTable.Add("MultiMarker", MultiMarker);
			hashTable.Add("Stacked", Stacked);
			hashTable.Add("Tension", Tension);
			hashTable.Add("Thickness", Thickness);
			return hashTable;
		}

		public override bool RetrieveXmlStyle(System.Xml.XmlNode xmlDoc) 
		{
			try
			{
				// A missing element makes the indexer return null, so reading InnerXml throws. The
				// catch then returns false, with any earlier values already applied. Tension is
				// still limited to 0 to 100 by its setter.
				DashStyle = (DashStyle)Enum.Parse(typeof(DashStyle), xmlDoc["DashStyle"].InnerXml);
				EndCapStyle = (LineCap)Enum.Parse(typeof(LineCap), xmlDoc["EndCapStyle"].InnerXml);
				LineJoin = (LineJoin)Enum.Parse(typeof(LineJoin), xmlDoc["LineJoin"].InnerXml);
				LineSeriesType = (LineSeriesType)Enum.Parse(typeof(LineSeriesType), xmlDoc["LineSeriesType"].InnerXml);
				MultiMarker = Boolean.Parse(xmlDoc["MultiMarker"].InnerXml);
				Stacked = Boolean.Parse(xmlDoc["Stacked"].InnerXml);
				Tension = Int32.Parse(xmlDoc["Tension"].InnerXml);
				Thickness = Int32.Parse(xmlDoc["Thickness"].InnerXml);
				return true;
			} catch 
			{
				return false;
			}
		}
	}
}
