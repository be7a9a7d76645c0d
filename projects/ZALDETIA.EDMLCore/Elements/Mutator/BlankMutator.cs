/*
 * Represents a mutator that carries no data of its own. Its EDML is an empty "BlankMutator"
 * element inside the shared "Mutator" wrapper, and it keeps the base class's empty code
 * generation.
 */
using System;
using System.Xml;
using System.CodeDom;

namespace ZALDETIA.EDMLCore.Elements.Mutator
{
	/// <summary>
	/// Summary description for BlankMutator.	
	/// </summary>
	public class BlankMutator : AMutator	
	{
		#region Constants

		public const string EDMLRootNodeName = "BlankMutator";

		#endregion

		#region Constructors

		public BlankMutator() : base() {}

		#endregion
		
		#region Overriden Public Properties

		public override MutatorTypes Type
		{
			get { return MutatorTypes.BlankMutator; }
		}
		#endregion

		#region Overridden Public Member Functions

		public override object Clone()
		{
			BlankMutator oClone = new BlankMutator();
			oClone.Copy(this);

			return oClone;
		}

		public override object DeepClone()
		{
			BlankMutator oClone = new BlankMutator();
			oClone.DeepCopy(this);

			return oClone;
		}

		public override void LoadFromEDML(XmlElement SourceNode)
		{
            // The node given is the inner "BlankMutator" element, so the base data is read from
            // its parent wrapper. Without an element parent, nothing is loaded.
            if (SourceNode.ParentNode != null && SourceNode.ParentNode.NodeType == XmlNodeType.Element) { base.LoadFromEDML ((XmlElement)SourceNode.ParentNode); }
		}

		public override XmlElement GenerateEDML(XmlDocument ParentDocument, XmlNode ParentNode)
		{
			XmlElement oNewNode = base.GenerateEDML(ParentDocument, ParentNode);
			
			XmlElement oRootNode = ParentDocument.CreateElement(EDMLRootNodeName);
			oNewNode.AppendChild(oRootNode);
			
			return oNewNode;
		}

		#endregion
	}
}
