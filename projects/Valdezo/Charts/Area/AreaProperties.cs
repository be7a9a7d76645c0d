/*
 * Stores the style settings of an area chart: drop line color, dash style and width, series depth,
 * curve tension, stacking, curving and outline. Most setters raise PropertiesChanged only when the
 * value actually changes. When Series is on and NumSeries is set, MakeSeriesStyle builds one
 * BackgroundSeriesStyle per series, colored from the SeriesColor array, and loads them into an
 * AreaSeriesStyleCollection. That collection keeps no list of its own: it reads and writes the
 * owner's seriesArrayList, attaches its Changed handlers to each added item's ValueChanged, and
 * the owner passes Changed on as PropertiesChanged. GenerateXmlStyle and RetrieveXmlStyle map a
 * subset of the settings to a name-keyed dictionary and read them back from XML child elements.
 */
using System;
using Valdezo.Glib;
using Valdezo.Glib.Design;
using System.Xml;
using System.Drawing;
using System.Windows;
using System.Drawing.Design;
using System.Collections;
using System.Drawing.Drawing2D;
using System.ComponentModel;
using System.ComponentModel.Design;

using Valdezo.Glib.Styles;
using Valdezo.Glib.Drawing;
using System.Web.UI;
using System.Security.Permissions;

namespace Valdezo.Charts.Area{	

	/// <summary>
	/// Holds the style settings of an area chart.
	/// </summary>

	public class AreaProperties: Properties{
		
		#region Declares
		private bool dropLine;
		private int seriesDepth;
		private int thickness;
		/// <summary>
		/// Whether per-series styles are used; changing it runs MakeSeriesStyle, which either
		/// rebuilds the styles or drops seriesCollection.
		/// </summary>
		private Boolean series;
		private Boolean stacked;
		private Boolean curve;
		/// <summary>
		/// Series count last accepted by NumSeries; MakeSeriesStyle sizes its style array from it,
		/// and the setter never stores zero.
		/// </summary>
		private int nSeries;
		private DashStyle dashStyle;
		private int tension;
		private Boolean outline;
		private Color dropLineColor;
		/// <summary>
		/// Fill colors for newly built series styles, indexed by series; only written through
		/// SeriesColor.
		/// </summary>
		private Color[] seriesColor;
		/// <summary>
		/// Created lazily by SeriesStyle and set back to null when Series is turned off.
		/// </summary>
		private AreaSeriesStyleCollection seriesCollection;
		/// <summary>
		/// Item storage for AreaSeriesStyleCollection, which reads and writes this list rather than
		/// a field of its own.
		/// </summary>
		[NonSerialized]
		internal ArrayList seriesArrayList;
		#endregion

		/// <summary>
		/// Copies the drawing settings through the property setters, so each changed value raises
		/// PropertiesChanged and the 0–100 checks on depth and tension apply; Series, the series
		/// styles and the colors are left as they are. If any step throws, for example when
		/// areaProperties is null, it returns false and keeps the values copied so far.
		/// </summary>
		public bool Clone(AreaProperties areaProperties){
			try{
			this.Curved = areaProperties.Curved;
			this.DropLine = areaProperties.DropLine;
			this.DropLineColor = areaProperties.DropLineColor;
			this.DropLineDashStyle = areaProperties.DropLineDashStyle;
			this.DropLineWidth = areaProperties.DropLineWidth;
			this.OutLine= areaProperties.OutLine;
			this.SeriesDepth = areaProperties.SeriesDepth;
			this.Stacked = areaProperties.Stacked;
			this.Tension = areaProperties.Tension;
			return true;
			}catch{ return false; }
		}

		#region Constructors

		/// <summary>
		/// Sets the same defaults that Reset restores; seriesArrayList must exist before
		/// SeriesStyle is read, because the collection indexes it directly.
		/// </summary>
		public AreaProperties(){
			seriesDepth = 90;
			thickness = 1;
			tension = 50;
			dropLineColor = Color.Black;
			outline = true;
			this.seriesArrayList = new ArrayList();
			this.stacked = true;
		}

		#endregion

		#region Property Access
		
		[Description("Drop Line Color.")]
		[NotifyParentProperty(true)]
		[DefaultValue(typeof(Color),"Black")]
		public virtual Color DropLineColor {
			get {
				return dropLineColor;
			}
			set {
				if(dropLineColor != value){
					dropLineColor = value;
					OnPropertiesChanged(EventArgs.Empty);
				}
			}
		}

		[Description("The style used for dashed lines drawn with this dropline.")]
		[NotifyParentProperty(true)]
		[DefaultValue((DashStyle)DashStyle.Solid)]
		[Editor(typeof(Valdezo.Glib.Design.UIEditors.DashStyleEditor), typeof(System.Drawing.Design.UITypeEditor))]
		public virtual DashStyle DropLineDashStyle {
			get{return dashStyle;}
			set{
				// DashStyle.Custom is refused silently, so only the predefined dash patterns can
				// be stored.
				if(dashStyle != value && value != DashStyle.Custom){
					dashStyle = value;
					this.OnPropertiesChanged(EventArgs.Empty);
				}
			}
		}

		[Description("the width of this dropline.")]
		[NotifyParentProperty(true)]
		[DefaultValue(1)]
		public virtual int DropLineWidth {
			get {
				return thickness;
		
			}
			set {

				if(thickness != value){
					thickness = value;
					OnPropertiesChanged(EventArgs.Empty);
				}
			}
		}

		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		[Browsable(false)]
		[DefaultValue(false)]
		public virtual bool OutLine{
			get {
				return outline;
			}
			set {
				if(outline != value) {
					outline = value;
					OnPropertiesChanged(EventArgs.Empty);
				}
			}
		}


		[DefaultValue(false)]
		[NotifyParentProperty(true)]
		[Description("Determines whether the dropline show or hidden.")]
		public virtual bool DropLine {
			get {return dropLine;}
			set{
				if(dropLine != value) {
					dropLine = value;
					OnPropertiesChanged(EventArgs.Empty);
				}
			}
		}

		[Description("The series depth for real3D.")]
		[NotifyParentProperty(true)]
		[DefaultValue(90)]
		public virtual int SeriesDepth{
			get {
				return seriesDepth;
			}
			set {
				// Values outside 0–100 are dropped without an error; for example, setting 120
				// leaves the current 90 in place.
				if(value >= 0 && value <= 100){
					if(seriesDepth != value){
						seriesDepth = value;
						OnPropertiesChanged(EventArgs.Empty);
					}
				}
			}
		}

		[DefaultValue(50)]
		[NotifyParentProperty(true)]
		[Description("Specifies the tension of the curve.")]
		public virtual int Tension{
			get{
				return tension;
			}
			set{
				if(tension != value){
					// Same silent 0–100 rule as SeriesDepth, checked after the equality test.
					if(value >= 0 && value <= 100){
						tension = value;
						OnPropertiesChanged(EventArgs.Empty);
					}
				}
			}
		}

		[Description("Determines whether the Serie Style stacked.")]
		[NotifyParentProperty(true)]
		[DefaultValue(true)]
		public virtual bool Stacked{
			get{
				return stacked;
			}
			set{
				if(stacked != value){
					stacked = value;
					OnPropertiesChanged(EventArgs.Empty);
					// Stacked also raises StackedChanged, after the general PropertiesChanged, so
					// listeners can react to the stacking change on its own.
					OnStackedChanged(EventArgs.Empty);
				}
			}
		}

		[DefaultValue(false)]
		[NotifyParentProperty(true)]
		[Description("Determines whether used the area is curved or line.")]
		public virtual bool Curved{
			get {
				return curve;
			}
			set{
				if(curve != value){
					curve = value;
					OnPropertiesChanged(EventArgs.Empty);
				}
			}
		}
	
		[Description("Indicated used the series style for the area chart.")]
		[NotifyParentProperty(true)]
		[DefaultValue(false)]
		public virtual bool Series {
			get {
				return series;
			}
			set {
				if(series != value){
					series = value;
					// Turning Series off always runs MakeSeriesStyle, which drops the collection.
					// Turning it on rebuilds only when no collection exists or its count differs
					// from NumSeries, so existing per-series edits survive when the count still
					// matches.
					if(!value||(seriesCollection==null)||(seriesCollection.Count!=this.NumSeries))
						this.MakeSeriesStyle();
					OnPropertiesChanged(EventArgs.Empty);
				}
			}
		}

		[Description("MultiSeries Style")]
		[NotifyParentProperty(true)]
		[Editor(typeof(CollectionEditor), typeof(UITypeEditor))]
		[PersistenceModeAttribute(PersistenceMode.InnerProperty)]
		[DesignerSerializationVisibility( DesignerSerializationVisibility.Content)]
		public virtual AreaSeriesStyleCollection SeriesStyle {
			// Created on first read, with Changed passed on as PropertiesChanged. After
			// MakeSeriesStyle nulls it, the next read builds a new, hooked collection over the
			// same seriesArrayList.
			get{
				if (seriesCollection == null) {
					seriesCollection = CreateSeriesCollection();
					seriesCollection.Changed += new EventHandler(CollectionProperties_ItemChanged);
				}
				return seriesCollection;
			}
		}

		AreaSeriesStyleCollection CreateSeriesCollection() {
			return new AreaSeriesStyleCollection(this);	
		}

		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		[Browsable(false)]
		public Color[] SeriesColor{
			// Write-only. Storing the array raises no event and rebuilds nothing, so it must be
			// set before NumSeries or Series triggers MakeSeriesStyle, which reads one color per
			// series.
			set {
				if(seriesColor != value){
					seriesColor = value;		
				}
			}
		}	
		#endregion

		#region Internal Property
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		[Browsable(false)]
		[RefreshProperties(RefreshProperties.Repaint)]
		internal int NumSeries{
			set{
				// Zero and unchanged values are ignored. Example: going from 3 to 4 series with a
				// 3-item collection calls MakeSeriesStyle, but that does nothing unless Series is
				// on.
				if(nSeries != value && value != 0){
					nSeries = value;
					if((seriesCollection==null)||(seriesCollection.Count!=value))
						this.MakeSeriesStyle();
				}
			}
			get{ return nSeries; }
		}
		#endregion
			
		#region Private Functions
		/// <summary>
		/// With Series on, replaces the collection contents with nSeries new styles whose fill
		/// color (the WinForms or web fill, chosen by WebMode) is seriesColor[i], so seriesColor
		/// needs at least nSeries entries. With Series off it only nulls seriesCollection, and the
		/// items stay in seriesArrayList.
		/// </summary>
		private void MakeSeriesStyle(){
			if(series == true){
				BackgroundSeriesStyle[] cols = new BackgroundSeriesStyle[nSeries];	
				for(int i=0;i< nSeries;i++){
					cols[i]= new BackgroundSeriesStyle();
					if(WebMode == false)
						cols[i].FillObject.BackColor = seriesColor[i];
					else cols[i].FillObjectWeb.BackColor = seriesColor[i];
				}
				// Clear empties the shared list without raising Changed, so the rebuild is
				// reported once, by AddRange.
				SeriesStyle.Clear();
				SeriesStyle.AddRange(cols);
			}else seriesCollection = null;
		}
		#endregion

		#region Event Request


		/// <summary>
		/// Passes edits to the series style collection on as a change of these properties.
		/// </summary>
		void CollectionProperties_ItemChanged(object sender, EventArgs e) {
			this.OnPropertiesChanged(e);
		}

		void DefaultProp_SereisStyleValueChanged(object sender, EventArgs e){
			OnPropertiesChanged(EventArgs.Empty);
		}

		protected virtual void AreaProp_BackgroundValueChanged(object sender, EventArgs e){}

		#endregion

		#region Virtual Function

		/// <summary>
		/// Writes the fields directly, so none of these restores raises PropertiesChanged. Only
		/// Series goes through its setter, which drops the series styles and raises the event if
		/// Series was on.
		/// </summary>
		public override void Reset(){
			seriesDepth = 90;
			thickness = 1;
			tension = 50;
			dropLineColor = Color.Black;
			outline = true;
			stacked = true;
			curve = false;
			dropLine = false;
			dashStyle = DashStyle.Solid;
			Series = false;
		}

		/// <summary>
		/// Only curve, drop line, dash style, stacking and tension are written, the color as an
		/// HTML string; depth, width and outline are not included.
		/// </summary>
		public override IDictionary GenerateXmlStyle(){
			Hashtable node = new Hashtable();
			node.Add("Name",this.XmlName);
			node.Add("Type",this.GetType());
			node.Add("Curved",this.Curved);
			node.Add("DropLine",this.DropLine);
			node.Add("DropLineColor",System.Drawing.ColorTranslator.ToHtml(this.DropLineColor));
			node.Add("DropLineDashStyle",this.DropLineDashStyle);
			node.Add("Stacked",this.Stacked);
			node.Add("Tension",this.Tension);
			return node;
		}

		/// <summary>
		/// Reads the elements that GenerateXmlStyle writes and applies them through the setters, so
		/// changes raise events and an out-of-range Tension is ignored. A missing element makes the
		/// XmlNode indexer return null and the parse throw; that is caught, and false is returned
		/// with the earlier values already applied.
		/// </summary>
		public override Boolean RetrieveXmlStyle(XmlNode xmlDoc){
			try{
				this.Curved = bool.Parse(xmlDoc["Curved"].InnerXml);
				this.DropLine = bool.Parse(xmlDoc["DropLine"].InnerXml);
				this.DropLineColor = System.Drawing.ColorTranslator.FromHtml(xmlDoc["DropLineColor"].InnerXml);
				this.DropLineDashStyle = (DashStyle)Enum.Parse(typeof(DashStyle),xmlDoc["DropLineDashStyle"].InnerXml);
				this.Stacked = bool.Parse(xmlDoc["Stacked"].InnerXml);
				this.Tension = int.Parse(xmlDoc["Tension"].InnerXml);
				return true;
			}catch{ return false; }
		}
		#endregion
	}
	
	#region Collection

	/// <summary>
	/// Typed IList of BackgroundSeriesStyle whose storage is the owner's seriesArrayList, so every
	/// instance made for the same owner sees the same items.
	/// </summary>
	[Serializable()]
	public class AreaSeriesStyleCollection: IList{
		#region Declares
		AreaProperties owner;
		EventHandler changedEvent;
		#endregion
		
		/// <summary>
		/// Raised on add, insert, replace and remove, but not on Clear. Items are given the handler
		/// list as it stands when they are added, so a handler attached to Changed later is not
		/// called by older items' ValueChanged.
		/// </summary>
		public event EventHandler Changed {
			add { changedEvent += value; }
			remove { changedEvent -= value; }		
		}
		#region Constructors
		public AreaSeriesStyleCollection( AreaProperties owner) {
			this.owner = owner;
		}
		#endregion
		
		#region Indexing
		internal ArrayList InnerArray {
			get {
				return owner.seriesArrayList;
			}
		}
		
		/// <summary>
		/// Range-checked against the shared list. The setter refuses null and raises Changed, but
		/// unlike Add it does not hook ValueChanged or set WebMode on the new item.
		/// </summary>
		public BackgroundSeriesStyle this[int index] {
			get {
				if(index < 0 || index >= InnerArray.Count)
					throw new ArgumentOutOfRangeException("index", index, String.Format("Invalid Argumnet {0}: {1}", "index", index.ToString()));
				return (BackgroundSeriesStyle)(this.InnerArray[index]);
			}	
			set {
				if(value == null) throw new ArgumentNullException("value");
				if(index < 0 || index >= InnerArray.Count)
					throw new ArgumentOutOfRangeException("index", index, String.Format("Invalid Argumnet {0}: {1}", "index", index.ToString()));
				InnerArray[index] = (BackgroundSeriesStyle)value;
				OnChanged();
			}
		}
		
		object IList.this[int index] {
			get {
				return this[index];
			}
			set {
				this[index] = (BackgroundSeriesStyle)value;
			}
		}
		#endregion
		
		/// <summary>
		/// Same value as Count.
		/// </summary>
		public int Length {
			get {return InnerArray.Count;}
		}
		
		public int Count {
			get{return InnerArray.Count;}
		}
		
		public bool IsReadOnly {
			get { return false; }
		}
		
		bool IList.IsFixedSize {
			get { return false; }
		}
		
		bool ICollection.IsSynchronized {
			get { return false; }
		}
		
		object ICollection.SyncRoot {
			get { return this; }
		}

		/// <summary>
		/// Appends to the list, then OnAdd hooks the last item, which is the one just added.
		/// </summary>
		public int Add(BackgroundSeriesStyle item){
			int ret = InnerArray.Add(item);
			OnAdd();
			OnChanged();
			return ret;
		}

		/// <summary>
		/// Same steps as the typed overload; OnAdd casts the item, so it must be a
		/// BackgroundSeriesStyle that implements ISupportWebMode.
		/// </summary>
		public int Add(object item){
			int ret = InnerArray.Add(item);
			OnAdd();
			OnChanged();
			return ret;
		}

		/// <summary>
		/// Appends all items, rehooks the whole list in OnAddRange, and raises Changed once for the
		/// batch.
		/// </summary>
		public void AddRange(BackgroundSeriesStyle[] items){
			InnerArray.AddRange(items);
			OnAddRange();
			OnChanged();
		}

		public void AddRange(object[] items) {
			InnerArray.AddRange(items);
			OnAddRange();
			OnChanged();
		}
		
		public IEnumerator GetEnumerator() {
			return InnerArray.GetEnumerator();
		}
		
		/// <summary>
		/// Unhooks the item's ValueChanged before removing it, so the removed style no longer
		/// raises this collection's Changed.
		/// </summary>
		public void RemoveAt(int index){
			if(index < 0 || index >= InnerArray.Count)
				throw new ArgumentOutOfRangeException("index", index, string.Format("Invalid Argumnet {0}: {1}", "index", index.ToString()));
			((BackgroundSeriesStyle)InnerArray[index]).ValueChanged -= changedEvent;
			InnerArray.RemoveAt(index);
			OnChanged();
		}

		/// <summary>
		/// An item that is not in the list is ignored without an error.
		/// </summary>
		public void Remove(object item){
			int index = InnerArray.IndexOf(item,0);
			if(index != -1)RemoveAt(index);
		}

		public void Insert(int index, object item){
			if(item == null) throw new ArgumentNullException(String.Format("Invalid Argument {0}: {1}", "value", "null"));
			// An index equal to Count appends. The inserted item gets the ValueChanged wiring and
			// WebMode that Add gives.
			if(index < 0 || index > InnerArray.Count)
				throw new ArgumentOutOfRangeException("index", index, string.Format("Invalid Argumnet {0}: {1}", "index", index.ToString()));
			InnerArray.Insert(index,item);
			((BackgroundSeriesStyle)item).ValueChanged += changedEvent;
			((ISupportWebMode)item).WebMode = owner.WebMode;
			OnChanged();
		}

		/// <summary>
		/// Null is refused here, so Contains(null) throws rather than returning false.
		/// </summary>
		public int IndexOf(object item){
			if(item == null) throw new ArgumentNullException(String.Format("Invalid Argument {0}: {1}", "value", "null"));
			return InnerArray.IndexOf(item,0);
		}
		
		public void Clear() {
			InnerArray.Clear();
		}
		
		public bool Contains(object item) {
			return !(IndexOf(item)==-1);
		}
		
		/// <summary>
		/// Copies in list order starting at dest[index]; dest needs room for Count items from that
		/// position.
		/// </summary>
		void ICollection.CopyTo(Array dest, int index) {
			int count = InnerArray.Count;
			for(int i=0; i<count; i++)
				dest.SetValue(InnerArray[i], i+index);
		}
		

		int IList.Add(object item) {
			int ret = InnerArray.Add(item);
			OnAdd();
			OnChanged();
			return ret;
		}

		/// <summary>
		/// Relies on the new item being at Count - 1 and gives it the current Changed handlers and
		/// the owner's WebMode.
		/// </summary>
		void OnAdd(){
		
			((BackgroundSeriesStyle)this[Count - 1]).ValueChanged += changedEvent;
			((ISupportWebMode)this[Count - 1]).WebMode = owner.WebMode;
		}

		void OnAddRange() {
			// Loops over every item, not just the new ones; the handler is taken off first, so
			// items already present keep it once.
			for(int i = 0; i < Count;i++){
				((BackgroundSeriesStyle)this[i]).ValueChanged -= changedEvent;
				((BackgroundSeriesStyle)this[i]).ValueChanged += changedEvent;
				((ISupportWebMode)this[i]).WebMode = owner.WebMode;
			}
		}
		
		/// <summary>
		/// Raised with the collection as sender and empty event data.
		/// </summary>
		void OnChanged() {
			if(changedEvent != null)
				changedEvent(this, EventArgs.Empty);
		}
	}

	#endregion
}
