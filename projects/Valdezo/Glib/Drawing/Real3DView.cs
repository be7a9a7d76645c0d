/*
 * Holds a 3D view's horizontal and vertical rotation, a base zoom, an added camera depth and a
 * modifier key. Every setter that raises ValueChanged first compares with the stored value, so
 * listeners see only real changes. RealCamera adds the base zoom to the Zoom property's value.
 * GenerateXmlStyle writes the name, type and the three public values into a hashtable, and
 * RetrieveXmlStyle reads them back from the child elements of an XML node.
 */
using System;
using System.Drawing.Design;
using System.Drawing.Drawing2D;
using System.ComponentModel;
using System.Xml;
using System.Collections;
using System.Windows.Forms;
using Valdezo.Utils.Serialization;
using Valdezo.Glib.Drawing.Drawing3D;
using Valdezo.Glib.Design;
using Valdezo.Glib.Design.UIEditors;

namespace Valdezo.Glib.Drawing
{
	/// <summary>
	/// The default view is horizontal -30, vertical 45, with a base zoom of 20.
	/// </summary>
	[Editor(typeof(ScrollBarUIEditor), typeof(UITypeEditor)),TypeConverterAttribute(typeof(ExpandableObjectConverter))]
	public class Real3DView : IStyleSerializer
	{
		/// <summary>
		/// zoom is a fixed base of 20 that no setter changes; cameraView is the field that the Zoom
		/// property reads and writes, and it starts at 0.
		/// </summary>
		private int hRotate, vRotate, zoom, cameraView;
		public int z;
		/// <summary>
		/// The modifier key for rotating the view; it defaults to Alt.
		/// </summary>
		private Keys real3DKeyRotate = Keys.Alt;
		/// <summary>
		/// A plain flag: none of the setters in this class touch it.
		/// </summary>
		private bool dirty;
		private string xmlname;
		private object[] ignoreNode;
		public event EventHandler ValueChanged;

		#region Constructors...
		/// <summary>
		/// Only this constructor sets XmlName, to "Real3DView".
		/// </summary>
		public Real3DView()
		{
			hRotate = -30;
			vRotate = 45;
			zoom = 20;
			z = 18;
			xmlname = "Real3DView";
		}

		/// <summary>
		/// All three arguments are ignored, and XmlName stays null.
		/// </summary>
		public Real3DView(int horizontal, int vertical, int zoom)
		{
			hRotate = -30;
			vRotate = 45;
			this.zoom = 20;
			z = 18;
		}
		#endregion

		#region Properties
		[
			Browsable(false), DesignOnly(true),
			DefaultValue(Keys.Alt), 
			Description("Indicate the keyboard code for control view of a Real3D")
		]
		public Keys KeyControl
		{
			get	{ return real3DKeyRotate;}
			set 
			{
				// Assigning the current value again raises no event.
				if(real3DKeyRotate != value)
				{
					real3DKeyRotate = value;
					Value_Changed(EventArgs.Empty);
				}
			}
		}
		
		/// <summary>
		/// Accepts any int; no range check runs here.
		/// </summary>
		[
            Description("Determines how horizontal angle for view of a Real3D."),
			NotifyParentProperty(true), 
			DefaultValue(-30)
		]
		public int Horizontal_Rotate { get => hRotate; set { if(hRotate != value) { hRotate = value;Value_Changed(EventArgs.Empty);}; } }

		[
            Description("Determines how vertical angle for view of a Real3D."),
			NotifyParentProperty(true), 
			DefaultValue(45)
		]
		public int Vertical_Rotate { get => vRotate; set { if(vRotate != value) { vRotate = value;Value_Changed(EventArgs.Empty);}; } }

		/// <summary>
		/// Reads and writes cameraView rather than the base zoom, so a fresh instance reports Zoom
		/// 0 while RealCamera is 20.
		/// </summary>
		[
            Description("Determines how depth for view of a Real3D."),
            NotifyParentProperty(true)
		]
		public int Zoom { get => cameraView; set { if(cameraView != value) { cameraView = value;Value_Changed(EventArgs.Empty);}; } }
		#endregion

		[
			Browsable(false),
			NotifyParentProperty(true),
			DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)
		]
		public bool Dirty { get => dirty; set => dirty = value; }
		
		/// <summary>
		/// Base zoom plus Zoom: with Zoom set to 5 this gives 20 + 5 = 25.
		/// </summary>
		[
			Browsable(false),
			NotifyParentProperty(true),
			DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)
		]
		public int RealCamera { get => (zoom + cameraView); }

		#region Check Value
		/// <summary>
		/// The range is inclusive, so -180 and 180 pass while 180.5 fails.
		/// </summary>
		private bool CheckAngle(float arg)
		{
			if (arg>= -180 && arg <= 180) return true;
			else return false;
		}
		#endregion

		private void Value_Changed(EventArgs e)
		{
			// With no subscribers this does nothing.
			if (ValueChanged != null)
				ValueChanged(this,e);
		}
		#region InterfaceSerialized
		/// <summary>
		/// The keys match the element names that RetrieveXmlStyle reads, so values written here can
		/// be read back. Name is null for an instance built with the three-argument constructor.
		/// </summary>
		public System.Collections.IDictionary GenerateXmlStyle()
		{
			Hashtable xmlStyle = new Hashtable();
			xmlStyle.Add("Name", XmlName);			
			xmlStyle.Add("Type", this.GetType());
			xmlStyle.Add("Horizontal_Rotate",Horizontal_Rotate);
			xmlStyle.Add("Vertical_Rotate",Vertical_Rotate);
			xmlStyle.Add("Zoom",Zoom);
			return xmlStyle;
		}
			
		/// <summary>
		/// Each setter raises ValueChanged, so a restore can fire up to three events; a missing
		/// element or bad number stops it and returns false, leaving any values already set.
		/// </summary>
		public bool RetrieveXmlStyle(XmlNode xmlDoc)
		{
			try
			{	
				// A missing element makes the indexer return null, and reading InnerXml then
				// throws; the catch below turns that into false.
				Horizontal_Rotate = int.Parse(xmlDoc["Horizontal_Rotate"].InnerXml);
				Vertical_Rotate = int.Parse(xmlDoc["Vertical_Rotate"].InnerXml);
				Zoom = int.Parse(xmlDoc["Zoom"].InnerXml);
				return true;
			}
			catch
			{
				return false;
			}
		}

		[
        Browsable(false),
        DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)
        ]
        public string XmlName { get => xmlname; set => xmlname = value; }

		[
        DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden),
        Browsable(false)
        ]
        public object[] IgnoreNode { get => ignoreNode; set => ignoreNode = value; }
		#endregion
	}
}
