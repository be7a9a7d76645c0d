/*
 * Holds the scatter chart's line, regression and marker settings, and each setter raises
 * OnPropertiesChanged only when the stored value actually differs. When Series is on,
 * MakeSeriesStyle builds one ScatterSeriesStyle per series from SeriesColor and the MarkerType
 * names. It stores them through the SeriesStyle collection into seriesArrayList, which the
 * collection reads and writes as its storage. Setting NumSeries or Series triggers that rebuild
 * whenever the collection's count no longer matches NumSeries. Clone, GenerateXmlStyle and
 * RetrieveXmlStyle move the same seven scalar settings and leave the series styles out.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using System.Collections;
using Valdezo.Glib.Styles;
using Valdezo.Elements.Legend;
using Valdezo.Elements.Markers;
using Valdezo.Data.DataSet;
using Valdezo.Glib.Drawing;
using Valdezo.Glib.Axis;
using System.ComponentModel;
using Valdezo.Charts;


namespace Valdezo.Charts.Scatter
{
	/// <summary>
	/// Summary description for ScatterPropertes.
	/// </summary>
	public class ScatterProperties : Valdezo.Glib.Styles.Properties
	{
		private bool 		showLine;
		private bool 		regression;
		private bool 		series;
		private Color[]	seriesColor;
		private bool 		monoColor;
		private Color 	chartColor;
		private bool 		multiMarker;
		private Color 	lineColor;
		private int 	lineThickness;
		private System.Drawing.Drawing2D.DashStyle lineStyle;
		private bool	showRegressionInfo;
		ScatterSeriesStyleCollection seriesCollection;
		int 	seriesToRegression;
		
                /// <summary>
                /// Backing storage for ScatterSeriesStyleCollection.InnerArray; it lives on this
                /// object rather than on any one collection, so a collection recreated by the
                /// SeriesStyle getter sees the items already in it.
                /// </summary>
                [NonSerialized]
		internal ArrayList seriesArrayList;


		
		
/// <summary>
///  Clone the passed in Scatter Style infor into this Scatter Style
/// </summary>
/// <param name="scatterProperties"></param>
/// <returns></returns>
        public bool Clone( ScatterProperties scatterProperties)
        {
            // Each assignment goes through the public setter, so every differing value raises
            // OnPropertiesChanged; a null argument or a throwing setter returns false with the
            // earlier assignments already applied. Series, SeriesColor and SeriesStyle are not
            // copied.
            try
            {
                LineColor         = scatterProperties.LineColor;
                LineStyle         = scatterProperties.LineStyle;
                LineThickness     = scatterProperties.LineThickness;
                MultiMarker       = scatterProperties.MultiMarker;
                Regression        = scatterProperties.Regression;
                ShowLine          = scatterProperties.ShowLine;
                RegressionInfo    = scatterProperties.RegressionInfo;
                return true;
            }
            catch
            {
                return false;
            }
            
        }

		/// <summary>
		/// Stays 0 until NumSeries gets a nonzero value, and sizes the style array MakeSeriesStyle
		/// builds.
		/// </summary>
		int nSeries = 0;
		public ScatterProperties()
		{
			showLine = false;
			regression = false;
			// Created here because the SeriesStyle collection only reaches this list through its
			// owner and never creates it.
			seriesArrayList = new ArrayList();
			chartColor		= Color.DarkBlue;
			lineThickness		= 1;
			lineColor			= Color.Black;
			// Dash and a thickness of 1 match the DefaultValue attributes on LineStyle and
			// LineThickness, so the designer sees these starting values as unchanged.
			lineStyle			= System.Drawing.Drawing2D.DashStyle.Dash;
			seriesToRegression	= 1;
		}
		
		
		[NotifyParentProperty(true)]
		[DefaultValue(false)]
		public virtual bool ShowLine
		{
			get { return showLine; }
			set 
			{
				if(showLine != value)
				{
					showLine = value;
					OnPropertiesChanged(new EventArgs());
				}
			}
		}

		
		[NotifyParentProperty(true)]
		[DefaultValue(false)]
		public virtual bool Regression
		{
			get { return regression; }
			set 
			{
				if(regression != value)
				{
					regression = value;
					OnPropertiesChanged(new EventArgs());
				}
			}
		}

			[DefaultValue(1)]
		[NotifyParentProperty(true)]
		public virtual int LineThickness
		{
			get { return lineThickness; }
			set 
			{
				if(lineThickness != value)
				{
					lineThickness = value;
					OnPropertiesChanged(new EventArgs());
				}
			}
		}


		[DefaultValue(typeof(Color),"Black")]
		[NotifyParentProperty(true)]
		public virtual Color LineColor
		{
			get { return lineColor; }
			set 
			{
				if(lineColor != value)
				{
					lineColor =  value;
					OnPropertiesChanged(new EventArgs());
				}
			}
		}


        /// <summary>
        /// Get / Set the Line Style  (Default DashStyle.Dash)
        /// </summary>
        [Description( "The style used for dashed lines drawn with this Serie." )]
        [DefaultValue( System.Drawing.Drawing2D.DashStyle.Dash )]
        [NotifyParentProperty( true )]
        [Editor( typeof( Valdezo.Glib.Design.UIEditors.DashStyleEditor ), typeof( System.Drawing.Design.UITypeEditor ) )]
        public virtual System.Drawing.Drawing2D.DashStyle LineStyle
        {
            get { return lineStyle; }
            set
            {
                // DashStyle.Custom is ignored without error, like an unchanged value: the previous
                // style stays and no change is raised.
                if (lineStyle != value && value != System.Drawing.Drawing2D.DashStyle.Custom)
                {
                    lineStyle = value;
                    OnPropertiesChanged(new EventArgs());
                }
            }
        }

		
		[NotifyParentProperty(true)]
		[DefaultValue(false)]
		public virtual bool RegressionInfo
		{
			get { return showRegressionInfo; }
			set 
			{
				if(showRegressionInfo != value)
				{
					showRegressionInfo = value;
					OnPropertiesChanged(new EventArgs());
				}
			}
		}


		[DefaultValue(false)]
		[NotifyParentProperty(true)]
		public virtual bool MultiMarker
		{
			get { return multiMarker; }
			set 
			{
				if(multiMarker != value)
				{
					multiMarker=  value;
					OnPropertiesChanged(new EventArgs());
				}
			}
		}


		
		[NotifyParentProperty(true)]
		[DefaultValue(false)]
		public virtual bool Series
		{
			get { return series; }
			set 
			{
				if( series!= value)
				{
					series=  value;
					
					// Rebuild only when the style count is out of step with NumSeries; turning
					// Series off while the count still matches keeps the existing collection.
					if(seriesCollection == null || seriesCollection.Count != NumSeries)
						MakeSeriesStyle();
					
					OnPropertiesChanged(new EventArgs());
				}
			}
		}


		/// <summary>
		/// Get/Set a the appearance of individual series
		/// </summary>
		[System.Web.UI.PersistenceMode(System.Web.UI.PersistenceMode.InnerProperty)]
		[NotifyParentProperty(true)]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
		[Editor(typeof(System.ComponentModel.Design.CollectionEditor),typeof(System.Drawing.Design.UITypeEditor))]
		public virtual ScatterSeriesStyleCollection SeriesStyle
		{
			get 
			{
				// Created lazily; the collection holds no items of its own, so a new one at once
				// exposes whatever seriesArrayList already contains.
				if(seriesCollection == null)
					seriesCollection = CreateSeriesCollection();
				return seriesCollection;
			}
		}



		private ScatterSeriesStyleCollection CreateSeriesCollection()
		{
			return new ScatterSeriesStyleCollection(this);
		}



		[Browsable(false)]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public Color[] SeriesColor
		{
			set 
			{
				// Stores the caller's array reference, so later edits to that array reach the next
				// MakeSeriesStyle.
				if( seriesColor !=  value )
					seriesColor =  value;
			}			
		}


		[Browsable(false)]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		[RefreshProperties(RefreshProperties.Repaint)]
		internal int NumSeries
		{
			get { return nSeries; }
			set
			{
				// Zero and unchanged counts are ignored, so nSeries never returns to 0 once set.
				// Example: setting 3 while the collection holds 2 styles rebuilds it; setting 3
				// again does nothing.
				if( nSeries != value && value != 0)
				{
					
					nSeries = value;
					if(seriesCollection == null || seriesCollection.Count != value)
						MakeSeriesStyle();
				}
			}
		}
		

	
		/// <summary>
		/// Copy data from current properties to the SeriesStyle
		/// </summary>
		private void MakeSeriesStyle()
		{
				// Names come in the order Enum.GetNames returns them; series i takes name i %
				// nMarkers, so with more series than marker types the markers repeat from the
				// first.
				String[] marker_strings = System.Enum.GetNames(typeof(Valdezo.Elements.Markers.MarkerType));
				int nMarkers = marker_strings.Length;
	
				// SeriesColor must hold at least nSeries entries before this branch runs, since
				// element i is read for every series; with nSeries 0 the collection is only
				// cleared.
				if(series)
				{
					// The backing list lives on this owner and is shared, so without Clear the new
					// styles would be appended after the old ones. Clear and the AddRange below
					// each raise Changed.
					SeriesStyle.Clear();

					ScatterSeriesStyle[] temp = new ScatterSeriesStyle[nSeries];
				
					for(int i = 0; i < nSeries; i++)
					{
						temp[i] = new ScatterSeriesStyle();
						
						temp[i].MarkerType	= (Valdezo.Elements.Markers.MarkerType) (System.Enum.Parse(typeof(Valdezo.Elements.Markers.MarkerType), 
								marker_strings[i % nMarkers]));
						// The line reuses the series color with thickness 1; the other style
						// members keep their type defaults, such as LineStyle Solid.
						temp[i].SeriesColor = seriesColor[i];
						temp[i].LineThickness = 1;
						temp[i].LineColor = seriesColor[i];
					}	
					SeriesStyle.AddRange(temp);
				}
				else
					seriesCollection = null;
		}		


		/// <summary>
		/// Designer serialization finds this by its ShouldSerialize naming convention, so the
		/// styles are persisted only while Series is on.
		/// </summary>
		private bool ShouldSerializeSeriesStyle()
		{
			return series;
		}
		

		/// <summary>
		/// Override GenerateXmlStyle, to append any class properties that must be saved or
		/// need to be retrieved as Style;
		/// </summary>
		/// <returns></returns>
		public override System.Collections.IDictionary GenerateXmlStyle()
		{
             // The keys after Name and Type match the element names RetrieveXmlStyle reads back;
             // LineColor is stored as an HTML color string so ColorTranslator.FromHtml can parse
             // it.
             System.Collections.Hashtable htable =  new Hashtable();
             htable.Add("Name",XmlName);
             htable.Add("Type",this.GetType());

             htable.Add("LineColor",       System.Drawing.ColorTranslator.ToHtml(LineColor));
             htable.Add("LineStyle",       this.LineStyle);
             htable.Add("LineThickness",   this.LineThickness);
             htable.Add("MultiMarker",     MultiMarker);
             htable.Add("Regression",      Regression);
             htable.Add("RegressionInfo",  RegressionInfo);
             htable.Add("ShowLine",        ShowLine);
      
             return htable;
        }

		/// <summary>
		/// retriev the style Infor and store them into our private variables.
		/// </summary>
		/// <returns></returns>
		public override bool RetrieveXmlStyle(System.Xml.XmlNode xmlDoc)
		{
            // Each value comes from the InnerXml of the child element with the same name. A
            // missing element yields a null node, and a value that fails to parse throws; either
            // way false is returned and the settings read before it stay applied. A stored Custom
            // line style parses, but the setter ignores it.
            try
            {
                LineColor        = System.Drawing.ColorTranslator.FromHtml( ((System.Xml.XmlNode)xmlDoc["LineColor"]).InnerXml ) ;
                LineStyle        = (System.Drawing.Drawing2D.DashStyle) System.Enum.Parse(typeof(System.Drawing.Drawing2D.DashStyle),((System.Xml.XmlNode)xmlDoc["LineStyle"]).InnerXml);
                LineThickness    = int.Parse(((System.Xml.XmlNode)xmlDoc["LineThickness"]).InnerXml);
                MultiMarker      = bool.Parse(((System.Xml.XmlNode)xmlDoc["MultiMarker"]).InnerXml);
                Regression       = bool.Parse(((System.Xml.XmlNode)xmlDoc["Regression"]).InnerXml);
                RegressionInfo   = bool.Parse(((System.Xml.XmlNode)xmlDoc["RegressionInfo"]).InnerXml);
                ShowLine         = bool.Parse(((System.Xml.XmlNode)xmlDoc["ShowLine"]).InnerXml);
                return true;
            }
            catch 
            {
                return false;
            }
		}
	}
}
