/*
 * Style properties for the custom chart. When serialized, they carry only the name and the runtime
 * type, and RetrieveXmlStyle reports success without reading anything from the node.
 */
using System;
using System.Collections;
using System.Drawing.Design;
using System.Xml;
using Valdezo.Utils.Debug;
using Valdezo.Glib.Drawing;
using Valdezo.Glib.Axis;
using Drawing3D = Valdezo.Glib.Drawing.Drawing3D;
using Valdezo.Elements.Legend;
using Valdezo.Glib.Styles;
using Valdezo.Utils;

namespace Valdezo.Charts.Custom
{
	/// <summary>
	/// 自定義圖樣式類
	/// </summary>
	public class CustomProperties : Valdezo.Glib.Styles.Properties
	{
		#region Constructor 建構元
		public CustomProperties()
		{
		}
		#endregion

		#region Override Methods
		/// <summary>
		/// The table holds two entries: XmlName under "Name" and the concrete runtime type under
		/// "Type".
		/// </summary>
		public override System.Collections.IDictionary GenerateXmlStyle()
		{
			Hashtable ht = new Hashtable();
		
			ht.Add("Name", XmlName);
			ht.Add("Type", this.GetType());

			return ht;
		}

		public override bool RetrieveXmlStyle(XmlNode xmlDoc)
		{
			try
			{

				return true;
			}
			catch
			{
				return false;
			}
		}
		#endregion

	}
}
