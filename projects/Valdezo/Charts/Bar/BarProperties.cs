using System;
using System.Collections;
using System.ComponentModel;
using System.ComponentModel.Design;
using System.Drawing;
using System.Drawing.Design;
using System.Web.UI;
using System.Xml;

using Valdezo.Charts.Bar;
using Valdezo.Glib.Styles;

namespace Valdezo.Charts.Bar
{
	/// <summary>
	/// BarProperties contains the signficant properties for Bar Chart.
	/// BarProperties class is the sub-class of the Prroperties.
	/// So mean, it will inherit most of the properties, field and method
	/// of that class. It also provide all the public method to set that
	/// value.
	/// </summary>
	public class BarProperties : Properties
	{
		/// <summary>
		/// Shared by GroupSpacing and the read-only SpaceBetweenGroup.
		/// </summary>
		private int spaceBetweenGroup;
		private bool cylinder;
		private bool stacked;
		private bool unitBar;
		private bool series;
		private Color[] seriesColor;
		private int nSeries;
		private int barspacing;
		private int roundCorner;
		private BarSeriesStyleCollection seriesCollection;
		/// <summary>
		/// Backing list for BarSeriesStyleCollection. The collection holds no items of its own.
		/// </summary>
		[NonSerialized] internal ArrayList seriesArrayList;

		/// <summary>
		/// Constructor of the BarProperites class. Default setting of the property 
		/// will be initialize in that
		/// </summary>
		#region public BarProperties()
		public BarProperties()
		{
			spaceBetweenGroup = 10;
			seriesArrayList = new ArrayList();
			roundCorner = 10;
		}
		
		#endregion

		/// <summary>
		/// Copies spacing, cylinder, stacked, series and series styles, returning false if any step
		/// throws. Existing styles are replaced by copies of those of the source.
		/// Setting Series first may already build a fresh style list.
		/// </summary>
		public bool Clone(BarProperties barProperties)
		{
			try
			{
				this.BarSpacing = barProperties.BarSpacing;
				this.Cylinder = barProperties.Cylinder;
				this.GroupSpacing = barProperties.GroupSpacing;
				this.Stacked = barProperties.Stacked;
				this.Series = barProperties.Series;
				this.SeriesStyle.Clear();
				// Copies each style into a new one, so the two objects keep styles of their own.
				foreach (BackgroundSeriesStyle style in barProperties.SeriesStyle)
				{
					BackgroundSeriesStyle copy = new BackgroundSeriesStyle();
					copy.Clone(style);
					this.SeriesStyle.Add(copy);
				}
				return true;
			}
			catch
			{
				return false;
			}
		}

		#region public int RoundCorner
		/// <summary>
		/// RoundCorner: In 2D chart, Get or Set RoundCorner of the Bar Chart.
		/// </summary>
		[NotifyParentProperty(true)]
		[DefaultValue(10)]
		public int RoundCorner
		{
			get 
			{
				return roundCorner;
			}
			set
			{
				if(roundCorner != value)
				{
					roundCorner = value;
					OnPropertiesChanged(EventArgs.Empty);
				}
			}
		}
		#endregion

		#region UnitBar
		/// <summary>
		/// UnitBar : Get and Set UniBar
		/// </summary>
		[NotifyParentProperty(true)]
		[DefaultValue(false)]
		public bool UnitBar
		{
			get 
			{
				return unitBar;
			}
			set
			{
				if(unitBar != value)
				{	
					unitBar = value;
					OnPropertiesChanged(EventArgs.Empty);
				}
			}
		}
		#endregion

		#region Cylinder
		/// <summary>
		/// Cylinder:Get or Set Cylinder
		/// </summary>
		[DefaultValue(false)]
		[NotifyParentProperty(true)]
		public bool Cylinder
		{
			get{return cylinder;}
			set
			{
				if( cylinder != value)
				{
					cylinder = value;
					OnPropertiesChanged(EventArgs.Empty);
				}
			}
		}
		#endregion


		#region Series
		[DefaultValue(false)]
		[NotifyParentProperty(true)]
		public virtual bool Series
		{
			get{return series;}
			set
			{
				if(series != value)
				{
					series = value;
					// Turning Series on rebuilds styles when the count differs from NumSeries;
					// turning it off drops the collection.
					if (seriesCollection==null || seriesCollection.Count != NumSeries)
						MakeSeriesStyle();
					OnPropertiesChanged(EventArgs.Empty);
				}
			}
		}

		[Editor(typeof(CollectionEditor),typeof(UITypeEditor))]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
		[NotifyParentProperty(true)]
		[PersistenceMode(PersistenceMode.InnerProperty)]
		public virtual BarSeriesStyleCollection SeriesStyle
		{
			get
			{
				if (seriesCollection==null)
					seriesCollection = CreateSeriesCollection();
				return seriesCollection;
			}
		}

		private BarSeriesStyleCollection CreateSeriesCollection()
		{
			return new BarSeriesStyleCollection(this);
		}
		#endregion

		#region Stacked
		/// <summary>
		/// Stacked: Get or Set Stacked.
		/// </summary>
		[DefaultValue(false)]
		[NotifyParentProperty(true)]
		public bool Stacked
		{
			get{return stacked;}
			set
			{
				if( stacked != value)
				{
					stacked = value;
					// StackedChanged is raised before the general change event, so bar data is
					// rebuilt before other listeners respond.
					OnStackedChanged(EventArgs.Empty);
					OnPropertiesChanged(EventArgs.Empty);
				}
			}
		}
		#endregion

		#region public int BarSpace
		/// <summary>
		/// BarSpace: Get or Set the BarSpace.
		/// Remarks: It show the number that specify the space between a particular
		/// bar and another bar in that group.
		/// E.g, Space between x1 and x2.
		/// </summary>
		[DefaultValue(0)]
		[NotifyParentProperty(true)]
		public int BarSpacing
		{
			get{return barspacing;}
			set
			{
				if( barspacing != value)
				{
					barspacing = value;
					OnPropertiesChanged(EventArgs.Empty);
				}
			}
		}
		#endregion

		#region GroupSapce
		/// <summary>
		/// SpaceBetweenGroup: Get or Set the GroupSpacing. The group spacing is a
		/// number that specify the space between two group.
		/// E.g, Space between i1 and i2.
		/// </summary>
		[NotifyParentProperty(true)]
		[DefaultValue(10)]
		public int GroupSpacing
		{
			get{return spaceBetweenGroup;}
			set
			{
				if( spaceBetweenGroup != value)
				{
					spaceBetweenGroup = value;
					OnPropertiesChanged(EventArgs.Empty);
				}
			}
		}
		#endregion

		#region SpaceBetweenGroup
		/// <summary>
		/// SpaceBetweenGroup: Get only the spaceBetweenGroup
		/// </summary>
		[BrowsableAttribute(false)]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public int SpaceBetweenGroup
		{
			get{return spaceBetweenGroup;}
		}
		#endregion

		#region SeriesColor
		[BrowsableAttribute(false)]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public Color[] SeriesColor
		{
			set
			{ 
				if( seriesColor != value)
					seriesColor = value;
			}
		}
		#endregion

		#region NumSeries
		[BrowsableAttribute(false)]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		[RefreshProperties(RefreshProperties.Repaint)]
		internal int NumSeries
		{
			get{return nSeries;}
			set
			{
				// Zero is ignored, so an empty data source keeps the last series count.
				if( nSeries != value && value != 0)
				{
					nSeries = value;
					if (seriesCollection==null || seriesCollection.Count != value)
						MakeSeriesStyle();
				}
			}
		}
		#endregion

		/// <summary>
		/// With Series on, builds one default style per series and colours it from seriesColor[i].
		/// This requires SeriesColor to be set with at least nSeries entries, or the index throws.
		/// With Series off, the collection is dropped, but seriesArrayList keeps its items.
		/// </summary>
		private void MakeSeriesStyle()
		{
			if(series)
			{
				BackgroundSeriesStyle[] ss = new BackgroundSeriesStyle[nSeries];

				for (int i = 0; i < nSeries; i++)
				{
					ss[i] = new BackgroundSeriesStyle();
					// Web mode keeps its fill in a separate object, so only the one that matches
					// the mode is coloured.
					if (WebMode)
						ss[i].FillObjectWeb.BackColor=seriesColor[i];
					else
						ss[i].FillObject.BackColor=seriesColor[i];

					ss[i].ValueChanged +=new EventHandler(this.BarChartStyle_ItemChanged);
				}
				this.SeriesStyle.Clear();
				this.SeriesStyle.AddRange(ss);
			}
			else
				seriesCollection = null;
		}

		private void BarChartStyle_ItemChanged(object sender, EventArgs e)
		{
			OnPropertiesChanged(e);
		}

		/// <summary>
		/// Designer serialization writes SeriesStyle only while Series is on.
		/// </summary>
		private bool ShouldSerializeSeriesStyle()
		{
			return (bool) series;
		}
		
		#region Reset
		/// <summary>
		/// Reset the Properties back to its default
		/// </summary>
		#region public void Reset()
		public override void Reset()
		{
			bool wasStacked = stacked;
			spaceBetweenGroup = 10;
			cylinder = false;
			unitBar = false;
			barspacing = 0;
			series = false;
			stacked = false;
			roundCorner = 10;
			if (wasStacked)
				OnStackedChanged(EventArgs.Empty);
			OnPropertiesChanged(EventArgs.Empty);
		}
		#endregion
		#endregion

		#region Xml for Style
		#region GenerateXmlStyle()
		/// <summary>
		/// Only spacing, cylinder and stacked are written, so RoundCorner, UnitBar and Series are
		/// not saved or loaded.
		/// </summary>
		public override IDictionary GenerateXmlStyle()
		{
			Hashtable hashtable = new Hashtable();
			
			hashtable.Add("Name", this.XmlName);
			hashtable.Add("Type", GetType());
			hashtable.Add("BarSpacing", this.BarSpacing);
			hashtable.Add("Cylinder", this.Cylinder);
			hashtable.Add("GroupSpacing", this.GroupSpacing);
			hashtable.Add("Stacked", this.Stacked);
			
			return hashtable;
		}
		#endregion

		#region RetrieveXmlStyle(XmlNode xmlDoc)
		/// <summary>
		/// Fields are applied in order, so a missing or bad node after the first leaves the earlier
		/// values applied while the method returns false.
		/// </summary>
		public override bool RetrieveXmlStyle(XmlNode xmlDoc)
		{
			try
			{
				this.BarSpacing = int.Parse(xmlDoc["BarSpacing"].InnerXml);
				this.Cylinder = bool.Parse(xmlDoc["Cylinder"].InnerXml);
				this.GroupSpacing = int.Parse(xmlDoc["GroupSpacing"].InnerXml);	
				this.Stacked = bool.Parse(xmlDoc["Stacked"].InnerXml);
				return true;
			}
			catch
			{
				return false;
			}
		}
		#endregion
		#endregion
	}
}
