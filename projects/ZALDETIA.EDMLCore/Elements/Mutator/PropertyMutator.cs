/*
 * PropertyMutator models assigning a value to a property binding, holding an optional target and
 * an optional mutation value. GenerateEDML lets the base build a node, then appends a
 * PropertyMutator element with TargetProperty and MutationValue children. LoadFromEDML takes that
 * PropertyMutator element and passes its parent to the base. For code generation,
 * GeneratePreStatements supplies the value's setup statements and GenerateStatement emits an
 * assignment from the value expression to the target expression. Clone and DeepClone start from an
 * empty instance and fill it through Copy or DeepCopy.
 */
using System;
using System.Xml;
using System.CodeDom;
using ZALDETIA.EDMLCore.Elements.Value;

namespace ZALDETIA.EDMLCore.Elements.Mutator
{
	/// <summary>
	/// Summary description for PropertyMutator.	
	/// </summary>
	public class PropertyMutator : AMutator	
	{
		#region Constants

		public const string EDMLRootNodeName = "PropertyMutator";

		#endregion

		#region Internal Member Declaration
		
		/// <summary>
		/// Either field may be null; every copy, generate and validate step below checks before
		/// use.
		/// </summary>
		private PropertyBindingValue oTargetProperty;
		private AValue oMutationValue;

        #endregion

		#region Constructors

		public PropertyMutator() : base() { }

        public PropertyMutator(PropertyBindingValue NewTargetProperty) : this() 
		{
			this.oTargetProperty = NewTargetProperty;
		}

        public PropertyMutator(PropertyBindingValue NewTargetProperty, AValue NewMutationValue) : this(NewTargetProperty)
        {
            this.oMutationValue = NewMutationValue;
        }

        #endregion
				
		#region Public Properties

		public PropertyBindingValue TargetProperty
		{
			get { return oTargetProperty; }
			set
			{
				oTargetProperty = value;
				
				OnPropertyChanged ("TargetProperty");
			}
		}

		public AValue MutationValue
		{
			get { return oMutationValue; }
			set
			{
				oMutationValue = value;
				
				OnPropertyChanged ("MutationValue");
			}
		}
		#endregion

		#region Overridden Public Properties

		public override MutatorTypes Type
		{
			get { return MutatorTypes.PropertyMutator; }
		}
		#endregion
		
		#region Overridden Public Member Functions

		public override object Clone()
		{
			PropertyMutator oClone = new PropertyMutator();
			oClone.Copy(this);

			return oClone;
		}

		public override object DeepClone()
		{
			PropertyMutator oClone = new PropertyMutator();
			oClone.DeepCopy(this);

			return oClone;
		}

		public override void Copy(object SourceObject)
		{
			base.Copy (SourceObject);
			
			// The cast runs after base.Copy, so a source of another type throws
			// InvalidCastException once the base fields are already copied.
			PropertyMutator oSource = (PropertyMutator)SourceObject;

            // Copy shares the target and value instances; DeepCopy clones each one that is set.
            this.oTargetProperty = oSource.oTargetProperty;
			this.oMutationValue = oSource.oMutationValue;
		}

		public override void DeepCopy(object SourceObject)
		{
			base.DeepCopy (SourceObject);
			
			PropertyMutator oSource = (PropertyMutator)SourceObject;
			
			// Clone all the child nodes
            this.oTargetProperty = oSource.oTargetProperty != null ? (PropertyBindingValue)oSource.oTargetProperty.DeepClone() : null;
			this.oMutationValue = oSource.oMutationValue != null ? (AValue)oSource.oMutationValue.DeepClone() : null;
		}
		
		public override void LoadFromEDML(XmlElement SourceNode)
		{
            // The base attributes are read from the wrapping parent element, and this happens even
            // when the name check below fails.
            if (SourceNode.ParentNode != null && SourceNode.ParentNode.NodeType == XmlNodeType.Element) { base.LoadFromEDML ((XmlElement)SourceNode.ParentNode); }

			if (SourceNode.Name == EDMLRootNodeName)
			{
				// Children with other names are ignored, and a repeated child name overwrites the
				// earlier result through the setter.
				foreach (XmlElement oChildNode in SourceNode.ChildNodes)
				{
					switch (oChildNode.Name) 
					{
						case "TargetProperty": 
							AValue oTempVal = AValue.GetFromEDML((XmlElement)oChildNode.FirstChild); 
							// A target that is not a property binding is dropped to null rather
							// than rejected.
							if (oTempVal.Type == ValueTypes.PropertyBinding) 
							{ 
								// Loading goes through the property setters, so each loaded child
								// raises a change notification, unlike Copy and DeepCopy, which
								// write the fields directly.
								this.TargetProperty = (PropertyBindingValue)oTempVal; 
							}
							else
							{
								this.TargetProperty = null;
							}
							break;

						case "MutationValue": this.MutationValue = AValue.GetFromEDML((XmlElement)oChildNode.FirstChild); break;
					}
				}
			}
		}

		public override XmlElement GenerateEDML(XmlDocument ParentDocument, XmlNode ParentNode)
		{
			// Resulting shape: base node, then PropertyMutator, then TargetProperty and
			// MutationValue wrappers, each holding one generated element; absent parts are
			// omitted.
			XmlElement oNewNode = base.GenerateEDML(ParentDocument, ParentNode);
			
			XmlElement oRootNode = ParentDocument.CreateElement(EDMLRootNodeName);
			
            if (this.oTargetProperty != null) 
			{ 
				oRootNode.AppendChild(ParentDocument.CreateElement("TargetProperty"));
				// Children get the base node's last child as their parent argument, not the node
				// they are appended to.
				oRootNode.LastChild.AppendChild(this.oTargetProperty.GenerateEDML(ParentDocument, oNewNode.LastChild));
			}
			if (this.oMutationValue != null) 
			{
				oRootNode.AppendChild(ParentDocument.CreateElement("MutationValue"));
				oRootNode.LastChild.AppendChild(this.oMutationValue.GenerateEDML(ParentDocument, oNewNode.LastChild));
			}

			// The PropertyMutator element is attached only after its children are built, so it is
			// the base node's last child afterwards.
			oNewNode.AppendChild(oRootNode);
			
			return oNewNode;
		}

		public override CodeStatement GenerateStatement()
		{
			// Returns null when either side is missing or cannot produce an expression, so callers
			// must skip a null statement.
			if (this.oTargetProperty != null && this.oMutationValue != null)
			{
				CodeExpression oTargetExp = this.oTargetProperty.GenerateExpression();
				CodeExpression oMutationExp = this.oMutationValue.GenerateExpression();
				
				if (oTargetExp != null && oMutationExp != null)
				{
					// The target expression is the left side and the mutation expression the
					// right, giving target = value.
					return new CodeAssignStatement(oTargetExp, oMutationExp);
				}
			}

			return null;
		}
		
		public override CodeStatementCollection GeneratePreStatements()
		{
			CodeStatementCollection oStatements = new CodeStatementCollection();

			// Only the mutation value contributes pre-statements; the target adds none.
			if (this.oMutationValue != null) { oStatements.AddRange(this.oMutationValue.GeneratePreStatements()); }

			return oStatements;
		}

		public override bool IsElementValid(ref string ValidationErrorMessage)
		{
			// The flag starts true and is only ever cleared, so both children are still validated
			// after one fails, and each can report through the message.
			bool b = true;

			if (base.IsElementValid(ref ValidationErrorMessage))
			{
				// A missing target or value is not an error here; it only stops the assignment
				// from being generated.
				if (this.oTargetProperty != null) 
				{ 
					if (this.oTargetProperty.IsElementValid (ref ValidationErrorMessage) == false) { b = false; }	
				}

				if (this.MutationValue != null)
				{
					if (this.oMutationValue.IsElementValid(ref ValidationErrorMessage) == false) { b = false; }	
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
