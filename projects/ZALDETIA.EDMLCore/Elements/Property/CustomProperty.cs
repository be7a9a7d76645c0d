/*
 * Describes a property whose getter comes from a value element and whose setter comes from a
 * mutator, and produces both its EDML and a generated CodeDom property. Its EDML nests a
 * "CustomProperty" element, with optional "GetValue" and "SetMutator" children, inside the base
 * property wrapper, and LoadFromEDML reads the same shape back. GeneratePropertyMember builds each
 * accessor from its child's pre-statements, main statement and post-statements. It leaves out an
 * accessor whose child is null.
 */
using System;
using System.Xml;
using System.CodeDom;
using ZALDETIA.EDMLCore.Elements.Value;
using ZALDETIA.EDMLCore.Elements.Mutator;

namespace ZALDETIA.EDMLCore.Elements.Property
{
	public class CustomProperty : AProperty	
	{
		#region Constants

		public const string EDMLRootNodeName = "CustomProperty";

		#endregion

		#region Internal Member Declarations

		/// <summary>
		/// These public fields bypass the property setters, so writing them directly raises no
		/// change notification.
		/// </summary>
		public AValue oGetValue;
		public AMutator oSetMutator;

		#endregion

		#region Constructors

		public CustomProperty() : base() { }

		public CustomProperty (string NewID) : base (NewID) { }
		
		public CustomProperty (string NewID, string NewValueType) : base (NewID, NewValueType) { }

		public CustomProperty (string NewID, string NewValueType, AValue NewGetValue) : this(NewID, NewValueType)
		{
			oGetValue = NewGetValue;
		}

		public CustomProperty (string NewID, string NewValueType, AValue NewGetValue, AMutator NewSetMutator) : this(NewID, NewValueType, NewGetValue)
		{
			oSetMutator = NewSetMutator;
		}
		#endregion
		
		#region Public Properties

		public AValue GetValue
		{
			get { return oGetValue; }
			set
			{
				oGetValue = value;

				OnPropertyChanged("GetValue");
			}
		}

		public AMutator SetMutator
		{
			get { return oSetMutator; }
			set { oSetMutator = value; OnPropertyChanged("SetMutator"); }
		}

		#endregion
				
		#region Overridden Public Properties

		public override PropertyTypes Type
		{
			get { return PropertyTypes.CustomProperty; }	
		}
		#endregion
		
		#region Public Member Functions

		public override object Clone()
		{
			CustomProperty oClone = new CustomProperty();
			oClone.Copy(this);

			return oClone;
		}

		public override object DeepClone()
		{
			CustomProperty oClone = new CustomProperty();
			oClone.DeepCopy(this);

			return oClone;
		}

		/// <summary>
		/// Both children are shared with the source, not cloned. DeepCopy clones them instead; when
		/// a source child is null, DeepCopy leaves this object's field as it was.
		/// </summary>
		public override void Copy(object SourceObject)
		{
			base.Copy (SourceObject);
			
			CustomProperty oSource = (CustomProperty)SourceObject;

			this.oGetValue = oSource.oGetValue;
			this.oSetMutator = oSource.oSetMutator;
		}

		public override void DeepCopy(object SourceObject)
		{
			base.DeepCopy (SourceObject);
			
			CustomProperty oSource = (CustomProperty)SourceObject;

			// Clone all the child nodes
			if (oSource.oGetValue != null) { this.oGetValue = (AValue)oSource.oGetValue.DeepClone(); }
			if (oSource.oSetMutator != null) { this.oSetMutator = (AMutator)oSource.oSetMutator.DeepClone(); }
		}
        
		public override void LoadFromEDML(XmlElement SourceNode)
		{
            // The node given is the inner "CustomProperty" element, and the base data lives on its
            // parent wrapper. Unknown children are skipped, and each known child must hold its
            // serialized element as its first child.
            if (SourceNode.ParentNode != null && SourceNode.ParentNode.NodeType == XmlNodeType.Element) { base.LoadFromEDML ((XmlElement)SourceNode.ParentNode); }

			if (SourceNode.Name == EDMLRootNodeName)
			{
				foreach (XmlNode oChildNode in SourceNode.ChildNodes)
				{
					switch (oChildNode.Name)
					{
						case "GetValue": GetValue = AValue.GetFromEDML((XmlElement)oChildNode.FirstChild); break;
						case "SetMutator": SetMutator = AMutator.GetFromEDML((XmlElement)oChildNode.FirstChild); break;
					}
				}
			}
		}

		public override XmlElement GenerateEDML(XmlDocument ParentDocument, XmlNode ParentNode)
		{
			XmlElement oNewNode = base.GenerateEDML(ParentDocument, ParentNode);
			
			// The type-specific element is attached to the base wrapper before it is filled, and
			// the wrapper is returned. This gives the shape LoadFromEDML expects.
			XmlElement oRootNode = ParentDocument.CreateElement(EDMLRootNodeName);
			oNewNode.AppendChild(oRootNode);
			
			if (GetValue != null)
			{ 
				oRootNode.AppendChild(ParentDocument.CreateElement("GetValue"));
				oRootNode.LastChild.AppendChild(GetValue.GenerateEDML(ParentDocument, oRootNode.LastChild)); 
			}
			if (SetMutator != null) 
			{ 
				oRootNode.AppendChild(ParentDocument.CreateElement("SetMutator")); 
				oRootNode.LastChild.AppendChild(SetMutator.GenerateEDML(ParentDocument, oRootNode.LastChild)); 
			}

			return oNewNode;
		}
		
		public override CodeMemberProperty GeneratePropertyMember()
		{
			CodeMemberProperty oProperty = new CodeMemberProperty();
			
			oProperty.Name = this.ID;
			oProperty.Attributes = MemberAttributes.Public;

			// Names the base class can override get Override. Any other name gets Final, so the
			// generated property is not virtual.
			if (CoreRoutines.IsPropertyNameOverridable(this.ID))
			{
				oProperty.Attributes = oProperty.Attributes | MemberAttributes.Override;
			}
			else
			{
			    oProperty.Attributes = oProperty.Attributes | MemberAttributes.Final;
			}
			
			// Falls back to a type reference by name when CoreRoutines cannot resolve the value
			// type to a runtime Type.
			Type eType = CoreRoutines.GetTypeFromName(this.ValueType);
			if (eType != null)
				oProperty.Type = new CodeTypeReference(eType);
			else
				oProperty.Type = new CodeTypeReference(this.ValueType);

			// Generate some get code
			if (GetValue != null)
			{
				// Appends the pre-statements, then the return statement if there is one, then the
				// post-statements, in that order. Without a GetValue the property gets no getter.
				oProperty.HasGet = true;
				oProperty.GetStatements.AddRange(new CodeStatementCollection(GetValue.GeneratePreStatements()));
                CodeStatement stmtTemp = GetValue.GenerateReturnStatement();
                if(stmtTemp != null) oProperty.GetStatements.Add(stmtTemp);
				oProperty.GetStatements.AddRange(new CodeStatementCollection(GetValue.GeneratePostStatements()));
			}

			if (SetMutator != null)
			{
				// The setter is built in the same pre, main, post order from the mutator. Without
				// a SetMutator the property gets no setter.
				oProperty.HasSet = true;
				oProperty.SetStatements.AddRange(new CodeStatementCollection(SetMutator.GeneratePreStatements()));
                CodeStatement stmtTemp = SetMutator.GenerateStatement();
                if (stmtTemp != null) oProperty.SetStatements.Add(stmtTemp);
				oProperty.SetStatements.AddRange(new CodeStatementCollection(SetMutator.GeneratePostStatements()));
			}
				
			return oProperty;
		}

		public override bool IsElementValid(ref string ValidationErrorMessage)
		{
			bool b = true;

			// Children are checked only when the base passes. Both children are then checked
			// without stopping at the first failure, so each one gets to report into
			// ValidationErrorMessage.
			if (base.IsElementValid(ref ValidationErrorMessage))
			{
                if (this.GetValue != null && this.GetValue.IsElementValid(ref ValidationErrorMessage) == false) { b = false; }

				if (this.SetMutator != null)
				{
					if (this.SetMutator.IsElementValid (ref ValidationErrorMessage) == false) { b = false; }	
				}
			}
			else
			{
				b = false; 
			}

			return b;
		}
		
		#endregion
	}
}
