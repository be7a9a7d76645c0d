/*
 * Base for style objects. It holds the web or WinForms mode flag, an XML name that defaults to the
 * runtime type's name, and two change events that subclasses raise through the protected On
 * methods. Setting Suspend to true mutes both events until it is set back to false, and changes
 * made in the meantime are not replayed afterwards. Subclasses supply Reset and the XML style
 * writing and reading.
 */
using System;
using System.Xml;
using System.Web;
using System.Drawing.Drawing2D;
using System.ComponentModel;
using System.ComponentModel.Design;

using System.Collections;

using Valdezo.Glib.Design;
using Valdezo.Utils.Serialization;

namespace Valdezo.Glib.Styles{
	/// <summary>
	/// Definition for a base class properties.
	/// </summary>
	[TypeConverter(typeof(ExpandableObjectConverter))]
	public abstract class Properties : ISupportWebMode, IStyleSerializer{	
		
		#region Declares
		private bool suspend;
		/// <summary>
		/// Read only through the WebMode property; AreaProperties uses it to choose between the web
		/// fill and the WinForms fill.
		/// </summary>
		private bool webmode;         //true: query ASP mode false: query WinForm mode
		private string name;
		private object[] ignoreNode;
		
		#endregion
		
		#region Constructor
		public Properties(){
			// GetType returns the derived type, so each subclass gets its own class name, for
			// example AreaProperties.
			this.XmlName = this.GetType().Name;
		}
		#endregion

		#region Property Access

		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		[Browsable(false)]
		public bool WebMode{ 
			get{return webmode;	}set {webmode=value;} 
		}
		
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		[Browsable(false)]
		public bool Suspend	{set {suspend=value;}}
		#endregion

		#region Virtual Functions		
		/// <summary>
		/// Does nothing here; each subclass restores its own defaults.
		/// </summary>
		public virtual void Reset(){}
		#endregion

		#region Event
		public event EventHandler PropertiesChanged;
		protected virtual void OnPropertiesChanged(EventArgs e){
			// The event fires only when it has subscribers and Suspend is false; a change made
			// while suspended is dropped rather than queued.
			if(PropertiesChanged != null && !suspend)PropertiesChanged(this,e);
		}

		public event EventHandler StackedChanged;
		protected virtual void OnStackedChanged(EventArgs e){
			if(StackedChanged != null && !suspend)StackedChanged(this,e);
		}
		#endregion
		
		#region interface IStyleSerializer
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		[Browsable(false)]
		public string XmlName{
			get{return name;}
			set{name = value;}
		}
		
		[Browsable(false)]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public object[] IgnoreNode {
			get{ return ignoreNode; }
			set{ ignoreNode = value; }
		}

		public abstract IDictionary GenerateXmlStyle();
		public abstract Boolean RetrieveXmlStyle(XmlNode xmlDoc);
		#endregion
	}
}
