/*
 * Provides a property type with no data of its own. Code generation is left to the base class, and
 * its EDML is an empty "GenericProperty" element inside the base property wrapper.
 */
using System;
using System.Xml;
using System.CodeDom;
using ZALDETIA.EDMLCore.Elements.Value;
using ZALDETIA.EDMLCore.Elements.Mutator;

namespace ZALDETIA.EDMLCore.Elements.Property
{
	/// <summary>
	/// Summary description for GenericProperty.	
	/// </summary>
	public class GenericProperty : AProperty	
	{
		#region Constants

		public const string EDMLRootNodeName = "GenericProperty";

		#endregion
		
		#region Constructors

		public GenericProperty() : base() { }

		public GenericProperty (string NewID) : base (NewID) { }
		
		public GenericProperty (string NewID, string NewValueType) : base (NewID, NewValueType) { }
		
		#endregion

		#region Overridden Public Properties

		public override PropertyTypes Type
		{
			get { return PropertyTypes.GenericProperty; }	
		}
		#endregion
		
		#region Public Member Functions

		public override object Clone()
		{
			GenericProperty oClone = new GenericProperty();
			oClone.Copy(this);

			return oClone;
		}

		public override object DeepClone()
		{
			GenericProperty oClone = new GenericProperty();
			oClone.DeepCopy(this);

			return oClone;
		}

		public override CodeMemberProperty GeneratePropertyMember()
		{
			return (base.GeneratePropertyMember ());
		}

		public override void LoadFromEDML(XmlElement SourceNode)
		{
            // Only the base data on the parent wrapper is read; the inner element holds nothing to
            // load.
            if (SourceNode.ParentNode != null && SourceNode.ParentNode.NodeType == XmlNodeType.Element) { base.LoadFromEDML ((XmlElement)SourceNode.ParentNode); }
		}

		public override XmlElement GenerateEDML(XmlDocument ParentDocument, XmlNode ParentNode)
		{
			// The base wrapper is built first and the empty type element is appended to it.
			// LoadFromEDML, given that element, can then climb to the wrapper.
			XmlElement oNewNode = base.GenerateEDML(ParentDocument, ParentNode);
			
			XmlElement oRootNode = ParentDocument.CreateElement(EDMLRootNodeName);
			oNewNode.AppendChild(oRootNode);
			
			return oNewNode;
		}
		#endregion
	}
}
