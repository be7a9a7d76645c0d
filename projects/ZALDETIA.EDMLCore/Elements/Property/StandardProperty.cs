/*
 * Describes a property backed by a private field, with an optional default value, and generates
 * the property, the field and the default value's statements. Its EDML is a "StandardProperty"
 * element inside the base property wrapper, carrying a FieldName attribute and an optional
 * "DefaultValue" child. GeneratePropertyMember emits a getter that returns the field and a setter
 * that assigns the incoming value to it. GenerateFieldMemeber emits that field with the same type.
 * IsElementValid checks that the field name is present, not reserved and free of spaces.
 */
using System;
using System.Xml;
using System.CodeDom;
using ZALDETIA.EDMLCore.Elements;
using ZALDETIA.EDMLCore.Elements.Value;
using ZALDETIA.EDMLCore.Elements.Mutator;

namespace ZALDETIA.EDMLCore.Elements.Property
{
	/// <summary>
	/// Summary description for StandardProperty.	
	/// </summary>
	public class StandardProperty : AProperty	
	{
		#region Constants

		public const string EDMLRootNodeName = "StandardProperty";

		#endregion

		#region Internal Member Declarations

		/// <summary>
		/// Starts empty rather than null; IsElementValid reads its Length.
		/// </summary>
		string sFieldName = "";

		AValue oDefaultValue;

		#endregion

		#region Constructors

		public StandardProperty() : base() { }

		public StandardProperty (string NewID) : base (NewID) { }
		
		public StandardProperty (string NewID, string NewValueType) : base (NewID, NewValueType) { }

        public StandardProperty(string NewID, string NewValueType, string NewFieldName) : this(NewID, NewValueType) 
		{
            sFieldName = NewFieldName;
		}

        public StandardProperty(string NewID, string NewValueType, string NewFieldName, AValue NewDefaultValue) : this(NewID, NewValueType, NewFieldName) 
		{
			oDefaultValue = NewDefaultValue;
		}
		#endregion
		
		#region Public Properties

		public string FieldName
		{
            get { return sFieldName; }
			set
			{
                sFieldName = value;

				OnPropertyChanged ("FieldName");
			}
		}

		public AValue DefaultValue
		{
			get { return oDefaultValue; }
			set
			{
				oDefaultValue = value;
				
				OnPropertyChanged ("DefaultValue");
			}
		}

		#endregion
				
		#region Overridden Public Properties

		public override PropertyTypes Type
		{
			get { return PropertyTypes.StandardProperty; }	
		}
		#endregion
		
		#region Public Member Functions

		public override object Clone()
		{
			StandardProperty oClone = new StandardProperty();
			oClone.Copy(this);

			return oClone;
		}

		public override object DeepClone()
		{
			StandardProperty oClone = new StandardProperty();
			oClone.DeepCopy(this);

			return oClone;
		}

		public override void Copy(object SourceObject)
		{
			base.Copy (SourceObject);
			
			StandardProperty oSource = (StandardProperty)SourceObject;

			this.sFieldName = oSource.sFieldName;

            // Copy clones the default value just as DeepCopy does, so the copy never shares it
            // with the source.
            this.oDefaultValue = oSource.oDefaultValue != null ? (AValue)oSource.oDefaultValue.DeepClone() : null;
		}

		public override void DeepCopy(object SourceObject)
		{
			base.DeepCopy (SourceObject);
			
			StandardProperty oSource = (StandardProperty)SourceObject;
			
			// Clone all the child nodes
			this.sFieldName = oSource.sFieldName;
            this.oDefaultValue = oSource.oDefaultValue != null ? (AValue)oSource.oDefaultValue.DeepClone() : null;
		}
        
		public override void LoadFromEDML(XmlElement SourceNode)
		{
            // Only the FieldName attribute is read, and a missing attribute keeps the current
            // name. The child loop casts each child to XmlElement, so a non-element child throws.
            if (SourceNode.ParentNode != null && SourceNode.ParentNode.NodeType == XmlNodeType.Element) { base.LoadFromEDML ((XmlElement)SourceNode.ParentNode); }

			if (SourceNode.Name == EDMLRootNodeName)
			{
				foreach(XmlAttribute oNodeAttribute in SourceNode.Attributes)
				{
					switch (oNodeAttribute.Name) 
					{
						case "FieldName": this.FieldName = oNodeAttribute.Value; break;
					}
				}
				foreach (XmlElement oChildNode in SourceNode.ChildNodes)
				{
					switch (oChildNode.Name) 
					{
						case "DefaultValue": this.DefaultValue = AValue.GetFromEDML((XmlElement)oChildNode.FirstChild); break;
					}
				}
			}
		}

		public override XmlElement GenerateEDML(XmlDocument ParentDocument, XmlNode ParentNode)
		{
			XmlElement oNewNode = base.GenerateEDML(ParentDocument, ParentNode);
			
			XmlElement oRootNode = ParentDocument.CreateElement(EDMLRootNodeName);
			// FieldName is always written, even when empty. The DefaultValue element appears only
			// when a default is set, and the finished element is attached to the wrapper last.
			oRootNode.SetAttribute("FieldName", this.FieldName);
			if (oDefaultValue != null) 
			{ 
				oRootNode.AppendChild(ParentDocument.CreateElement("DefaultValue"));
				oRootNode.LastChild.AppendChild(oDefaultValue.GenerateEDML(ParentDocument, oNewNode.LastChild));
			}

			oNewNode.AppendChild(oRootNode);
			
			return oNewNode;
		}
		
		public override CodeMemberProperty GeneratePropertyMember()
		{
			CodeMemberProperty oProperty = new CodeMemberProperty();
			
			oProperty.Name = this.ID;
			oProperty.Attributes = MemberAttributes.Public;

			// Names the base class can override get Override; other names get Final, so the
			// property is not virtual.
			if (CoreRoutines.IsPropertyNameOverridable(this.ID))
			{
				oProperty.Attributes = oProperty.Attributes | MemberAttributes.Override;
			}
			else
			{
				oProperty.Attributes = oProperty.Attributes | MemberAttributes.Final;
			}
			
			Type eType = CoreRoutines.GetTypeFromName(this.ValueType);
			if (eType != null)
				oProperty.Type = new CodeTypeReference(eType);
			else
				oProperty.Type = new CodeTypeReference(this.ValueType);

			// The getter returns the named field and the setter assigns the incoming value to it.
			// FieldName must therefore match the field that GenerateFieldMemeber emits.
			oProperty.HasGet = true;
			oProperty.GetStatements.Add (new CodeMethodReturnStatement(new CodeArgumentReferenceExpression(this.FieldName)));
			oProperty.HasSet = true;
			oProperty.SetStatements.Add 
				(new CodeAssignStatement(new CodeArgumentReferenceExpression(this.FieldName), new CodePropertySetValueReferenceExpression()));
			
			return oProperty;
		}

		public override CodeMemberField GenerateFieldMemeber()
		{
			// The field is private and typed like the property, falling back to a type reference
			// by name when the value type cannot be resolved.
			CodeMemberField oProperty = new CodeMemberField();
			
			oProperty.Name = this.FieldName;
			oProperty.Attributes = MemberAttributes.Private;
			
			Type eType = CoreRoutines.GetTypeFromName(this.ValueType);
			if (eType != null)
			{
				oProperty.Type = new CodeTypeReference(eType);
			}
			else
			{
				oProperty.Type = new CodeTypeReference(this.ValueType);
			}

			return oProperty;
		}

		/// <summary>
		/// Only the default value's pre-statements are gathered; with no default, the collection is
		/// empty.
		/// </summary>
		public override CodeStatementCollection GenerateFieldMemeberPreStatements()
		{
			CodeStatementCollection stmtCollection = new CodeStatementCollection();

			if (this.DefaultValue != null) { stmtCollection.AddRange(this.DefaultValue.GeneratePreStatements()); }
			
			return stmtCollection;
		}
	
		public override CodeStatementCollection GenerateFieldMemeberPostStatements()
		{
			CodeStatementCollection stmtCollection = new CodeStatementCollection();

			if (this.DefaultValue != null) { stmtCollection.AddRange(this.DefaultValue.GeneratePostStatements()); }
			
			return stmtCollection;
		}
	

		public override bool IsElementValid(ref string ValidationErrorMessage)
		{
			bool b = true;

			if (base.IsElementValid(ref ValidationErrorMessage))
			{
				if (this.DefaultValue != null)
				{
					if (this.DefaultValue.IsElementValid (ref ValidationErrorMessage) == false) { b = false; }
				}

				// A reserved name returns false at once, so the space check is skipped. Otherwise
				// a name such as "my field" appends the spaces message and fails. An empty name
				// gets its own message. Each message is appended after a CR/LF pair, so earlier
				// messages are kept.
				if (this.FieldName.Length > 0)
				{
					if (CoreRoutines.IsPropertyNameOverridable(this.FieldName))
					{
						ValidationErrorMessage = ValidationErrorMessage + "\r\nField name is reserved by the base ADP class.  It cannot be used.";
						return false;
					}
					if (this.FieldName.Contains(" "))
					{
						ValidationErrorMessage = ValidationErrorMessage + "\r\nField name cannot contain spaces.";
						b = false;
					}
				}
				else
				{
					ValidationErrorMessage = ValidationErrorMessage + "\r\nField Name needs to be specified for a standard property.";
					b = false;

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
