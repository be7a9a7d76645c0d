/*
 * Holds the doughnut chart's style settings: highlight index and colour, start angle, label style,
 * exploded slice and its width, and an optional list of per-series styles. Most setters store a
 * value only when it differs and then raise OnPropertiesChanged, so listeners hear only of real
 * changes. The Series flag and NumSeries together decide when MakeSeriesStyle rebuilds the style
 * list. The items live in seriesArrayList and are reached through a DoughnutSeriesStyleCollection
 * that is created the first time SeriesStyle is read. SeriesColor must supply one colour per
 * series before such a rebuild runs with Series on.
 */
namespace Valdezo.Charts.Doughnut
{
	using System;
	using System.Drawing;
	using System.Xml;
	using System.Collections;
    using System.ComponentModel;
    using System.Web.UI;
    using Valdezo.Glib.Drawing;
    using Valdezo.Glib.Axis;
    using Valdezo.Glib.Styles;
    using Valdezo.Elements.Legend;
    using Valdezo.Charts.Pie;
	/// <summary>
	/// Style properties of the doughnut chart.
	/// </summary>
	public class DoughnutProperties : Properties
	{
        /// <summary>
        /// Fill colours indexed by series; MakeSeriesStyle reads entries 0 to nSeries-1, so the
        /// array needs at least nSeries entries.
        /// </summary>
        Color[] seriesColor;
        /// <summary>
        /// Series count; it starts at 0, and the NumSeries setter never sets it back to 0.
        /// </summary>
        int nSeries;
        bool series;
		int highlight;
		Color highlightColor;
		int startAngle;
		PieLabelStyle labelStyle;
		int slideToExplod;
		int explodeWidth;
        DoughnutSeriesStyleCollection seriesCollection;
        /// <summary>
        /// Storage for the series styles, shared by every DoughnutSeriesStyleCollection built with
        /// this owner; the field is left out of serialization.
        /// </summary>
        [NonSerialized]
        internal ArrayList seriesArrayList;
		/// <summary>
		/// labelStyle and series keep their zero defaults, and seriesCollection stays null until
		/// SeriesStyle is first read.
		/// </summary>
		public DoughnutProperties()
		{
			highlight = 0;
			slideToExplod = 0;
			highlightColor = Color.Red;
			startAngle = 0;
            seriesArrayList = new ArrayList();
            explodeWidth = 25;
		}
		/// <summary>
		/// Determines the Highlighting of the Pie
		/// </summary>
		[	
			NotifyParentPropertyAttribute(true),
			DefaultValue(0),
			System.ComponentModel.Description("Determines the index in the doughnut that will highlight. -1(No HighLight).")
		]
		public virtual int HighLight
		{
			get {return highlight;}
			// The equality guard means that assigning the current index again raises no change
			// notification; the same pattern is used by the other notifying setters.
			set
			{
				if (highlight != value)
				{
					highlight = value;
					OnPropertiesChanged(EventArgs.Empty);
				}
			}
		}

		/// <summary>
		/// Color of the Highlight
		/// </summary>
		[	
			NotifyParentPropertyAttribute(true),
			DefaultValue(typeof(Color), "Red"),
			System.ComponentModel.Description("The HightLight Color.")
		]
		public virtual Color HightLightColor
		{
			get {return highlightColor;}
			set
			{
				if (highlightColor != value)
				{
					highlightColor = value;
					OnPropertiesChanged(EventArgs.Empty);
				}
			}
		}

		/// <summary>
		/// The Angle the Pie is drawn at(for positioning)
		/// </summary>	
		[	
			NotifyParentPropertyAttribute(true),
			DefaultValue(0),
			System.ComponentModel.Description("The Value specify start drawing angle.")
		]
		public virtual int StartAngle
		{
			get {return startAngle;}
			set
			{
				if (startAngle != value)
				{
					startAngle = value;
					OnPropertiesChanged(EventArgs.Empty);
				}
			}
		}

		[	 
			NotifyParentPropertyAttribute(true),
			DefaultValue(false),
			System.ComponentModel.Description("Indicated used multiseries style.")
		]
		public virtual bool Series
		{
			get{return series;}
			set
			{
				if (series != value)
				{
					series = value;
                    // The rebuild runs only when there is no collection or its size differs from
                    // NumSeries. Example: with nSeries 3 and three stored styles, the rebuild is
                    // skipped whichever way the flag flips, so turning Series off keeps the
                    // existing collection.
                    if(seriesCollection == null || seriesCollection.Count != NumSeries)
                        MakeSeriesStyle();
					OnPropertiesChanged(EventArgs.Empty);
				}
			}
		}

		[	
			DefaultValue(0),
			DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden),
			System.ComponentModel.Browsable(false)
		]
		public virtual int SliceToExplode
		{
			get {return slideToExplod;}
			set
			{
				if (slideToExplod != value)
				{
					slideToExplod = value;
					OnPropertiesChanged(EventArgs.Empty);
				}
			}
		}
		
		//Width of the explode used by the Pie
		[	
			DefaultValue(25),
			DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden),
			System.ComponentModel.Browsable(false)
		]
		public virtual int ExplodeWidth
		{
			get {return explodeWidth;}
			set
			{
				// Negative widths are ignored and leave the previous value in place.
				if (explodeWidth != value && value >= 0)
				{
					explodeWidth = value;
					OnPropertiesChanged(EventArgs.Empty);
				}
			}
		}

		[	
			DefaultValue(PieLabelStyle.Inside),
			DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden),
			System.ComponentModel.Browsable(false)
		]
		public virtual PieLabelStyle LabelStyle
		{
			get{return labelStyle;}
			set
			{
				if (labelStyle != value)
				{
					labelStyle = value;
					OnPropertiesChanged(EventArgs.Empty);
				}
			}
		}

        [
            DesignerSerializationVisibility(DesignerSerializationVisibility.Content),
            NotifyParentPropertyAttribute(true),
            PersistenceMode(PersistenceMode.InnerProperty),
            Editor(typeof(System.ComponentModel.Design.CollectionEditor), typeof(System.Drawing.Design.UITypeEditor))
        ]
        public virtual DoughnutSeriesStyleCollection SeriesStyle
        {
            get
            {
                // The collection is created lazily, and it wraps this object's seriesArrayList
                // rather than a list of its own.
                if(seriesCollection == null)
                    seriesCollection = CreateSeriesCollection();
                return seriesCollection;
            }
        }
        DoughnutSeriesStyleCollection CreateSeriesCollection()
        {
            return new DoughnutSeriesStyleCollection(this);
        }
		/// <summary>
		/// Copies four settings through their setters, so each differing value raises its own
		/// notification; any exception from a setter or a change handler is caught and turned into
		/// false.
		/// </summary>
		public bool Clone(DoughnutProperties donutProperties)
		{
			try
			{
				HighLight = donutProperties.HighLight;
				HightLightColor = donutProperties.HightLightColor;
				LabelStyle = donutProperties.LabelStyle;
				StartAngle = donutProperties.StartAngle;	
				return true;
			}
			catch
			{
				return false;
			}
		}

        [
            DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden),
            System.ComponentModel.Browsable(false)
        ]
        public Color[] SeriesColor
        {
            // Write-only. It stores the array reference as given, with no notification and no
            // rebuild, so it has to be set before Series or NumSeries triggers MakeSeriesStyle.
            set
            {
                if(seriesColor != value)
                    seriesColor = value;
            }
        }

        [
            RefreshProperties(RefreshProperties.All),
            DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden),
            System.ComponentModel.Browsable(false)
        ]
        internal int NumSeries
        {
            get
            {
               return nSeries;
            }
            set
            {
                // A zero count is ignored. Example: going from 3 to 5 while three styles are
                // stored rebuilds the list to five entries; setting 3 again does nothing.
                if(nSeries != value && value != 0)
                {
                    nSeries = value;
                    if(seriesCollection == null || seriesCollection.Count != value)
                        MakeSeriesStyle();
                }
            }
        }

        /// <summary>
        /// When Series is on, it replaces the stored styles with nSeries fresh
        /// BackgroundSeriesStyle objects, each coloured from seriesColor. Each item's ValueChanged
        /// is wired back to OnPropertiesChanged.
        /// </summary>
        void MakeSeriesStyle()
        {
            if(series)
            {
                BackgroundSeriesStyle[] styles = new BackgroundSeriesStyle[nSeries];
                // Clear and AddRange each raise Changed.
                SeriesStyle.Clear();
                for(int i = 0; i < nSeries; i ++)
                {
                    styles[i] = new BackgroundSeriesStyle();
                    // In web mode the colour goes into FillObjectWeb, otherwise into FillObject.
                    if(WebMode)
                        styles[i].FillObjectWeb.BackColor = seriesColor[i];
                    else
                        styles[i].FillObject.BackColor = seriesColor[i];
                    // Forwards edits to a single item as a property change of the whole chart.
                    styles[i].ValueChanged += new EventHandler(CollectionProperties_ItemChanged);
                }
                SeriesStyle.AddRange(styles);
            }
            else
                seriesCollection = null;
        }

        private void CollectionProperties_ItemChanged(object sender, EventArgs e)
        {
            OnPropertiesChanged(e);
        }

        private void DefaultProp_SereisStyleValueChanged(object sender, EventArgs e)
        {
            OnPropertiesChanged(EventArgs.Empty);
        }

        /// <summary>
        /// Writes the fields directly, so no change notification is raised. labelStyle, nSeries and
        /// the series styles are left as they are.
        /// </summary>
        public override void Reset()
        {
            highlight = 0;
            slideToExplod = 0;
            highlightColor = Color.Red;
            startAngle = 0;
            explodeWidth = 25;
            series = false;
        }

        /// <summary>
        /// Saves only the highlight index, highlight colour and start angle, plus the name and
        /// type; the colour is written as an HTML colour string.
        /// </summary>
        public override IDictionary GenerateXmlStyle()
        {
            Hashtable docTable = new Hashtable();
            docTable.Add("Name",XmlName);
            docTable.Add("Type",GetType());
            docTable.Add("HighLight",HighLight);
            docTable.Add("HightLightColor",ColorTranslator.ToHtml(HightLightColor));
            docTable.Add("StartAngle",StartAngle);
            return docTable;
        }

        /// <summary>
        /// A missing element gives a null node, and unparsable text throws. Either way the method
        /// returns false, but the values already assigned before the failure stay applied.
        /// </summary>
        public override bool RetrieveXmlStyle(XmlNode xmlDoc)
        {
            try
            {
                HighLight = int.Parse(((XmlNode)xmlDoc["HighLight"]).InnerXml);
                HightLightColor = System.Drawing.ColorTranslator.FromHtml(((XmlNode)xmlDoc["HightLightColor"]).InnerXml);
                StartAngle = int.Parse(((XmlNode)xmlDoc["StartAngle"]).InnerXml);
                return true;
            }
            catch
            {
                return false;
            }
        }
	}
}
