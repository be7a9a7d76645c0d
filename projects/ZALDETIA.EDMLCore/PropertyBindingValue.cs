/*
 * Names a property and the model member that holds it, and turns them into a property read in the
 * generated code: this.Property for the current model, or this.Member.Property for a child. The
 * pair is stored as a Model attribute plus a Property element wrapping the property's own EDML,
 * under the base's node. ElementsValidationHelper.UpdateChildID finds these bindings by reflection
 * and rewrites TargetElement when a child's ID changes, so the member name here tracks that ID.
 */
using System.CodeDom;
using System.Xml;
using ZALDETIA.EDMLCore.Elements.Property;

namespace ZALDETIA.EDMLCore.Elements.Value
{
    /// <summary>
    /// A value bound to a property of a model: the property, and the model that holds it
    /// ("[CURRENT]" for the model being generated, else the name of its member holding the model).
    /// </summary>
    public class PropertyBindingValue : AValue
    {
        public new const string EDMLRootNodeName = "PropertyBindingValue";
        public const string CurrentModel = "[CURRENT]";

        private AProperty oProperty;
        /// <summary>
        /// Defaults to CurrentModel, so a new binding reads from the model being generated until a
        /// member name is set.
        /// </summary>
        private string sModel = CurrentModel;

        public PropertyBindingValue() { }

        public PropertyBindingValue(AProperty NewProperty, string NewModel)
        {
            oProperty = NewProperty;
            sModel = NewModel;
        }

        public AProperty TargetProperty
        {
            get { return oProperty; }
            set { oProperty = value; OnPropertyChanged("TargetProperty"); }
        }

        public string TargetElement
        {
            get { return sModel; }
            set { sModel = value; OnPropertyChanged("TargetElement"); }
        }

        public override ValueTypes Type
        {
            get { return ValueTypes.PropertyBinding; }
        }

        public override void Copy(object SourceObject)
        {
            base.Copy(SourceObject);
            PropertyBindingValue TypedObject = (PropertyBindingValue)SourceObject;
            // The property object is shared with the source, not cloned; DeepCopy is the one that
            // clones it.
            this.oProperty = TypedObject.oProperty;
            this.sModel = TypedObject.sModel;
        }

        public override void DeepCopy(object SourceObject)
        {
            base.DeepCopy(SourceObject);
            PropertyBindingValue TypedObject = (PropertyBindingValue)SourceObject;
            this.oProperty = TypedObject.oProperty != null ? (AProperty)TypedObject.oProperty.DeepClone() : null;
            this.sModel = TypedObject.sModel;
        }

        public override void LoadFromEDML(XmlElement SourceNode)
        {
            if (SourceNode.ParentNode != null && SourceNode.ParentNode.NodeType == XmlNodeType.Element)
                base.LoadFromEDML((XmlElement)SourceNode.ParentNode);
            if (SourceNode.Name == EDMLRootNodeName)
            {
                // A missing Model attribute reads as an empty string, which GenerateExpression
                // treats like CurrentModel. The property's EDML is the first child of the Property
                // element, and with several Property elements the last one wins.
                this.TargetElement = SourceNode.GetAttribute("Model");
                foreach (XmlElement oNode in SourceNode.ChildNodes)
                    if (oNode.Name == "Property")
                        this.TargetProperty = AProperty.GetFromEDML((XmlElement)oNode.FirstChild);
            }
        }

        public override XmlElement GenerateEDML(XmlDocument ParentDocument, XmlNode ParentNode)
        {
            XmlElement NewNode = base.GenerateEDML(ParentDocument, ParentNode);
            XmlElement Me = ParentDocument.CreateElement(EDMLRootNodeName);
            Me.SetAttribute("Model", this.TargetElement);
            // An unset property writes no Property element, so loading the node back leaves
            // TargetProperty as it was.
            if (this.TargetProperty != null)
            {
                Me.AppendChild(ParentDocument.CreateElement("Property"));
                Me.LastChild.AppendChild(this.TargetProperty.GenerateEDML(ParentDocument, Me.LastChild));
            }
            NewNode.AppendChild(Me);
            return NewNode;
        }

        /// <summary>The property's member (a property is generated under its ID) on the model.</summary>
        public override CodeExpression GenerateExpression()
        {
            // For example, TargetElement "oChild" with property ID "Width" gives
            // this.oChild.Width, while CurrentModel or an empty name gives this.Width.
            // TargetProperty must be set, which IsElementValid requires.
            CodeExpression oModel = new CodeThisReferenceExpression();
            if (!string.IsNullOrEmpty(this.TargetElement) && this.TargetElement != CurrentModel)
                oModel = new CodeFieldReferenceExpression(oModel, this.TargetElement);
            return new CodePropertyReferenceExpression(oModel, this.TargetProperty.ID);
        }

        public override string GetValue()
        {
            return this.TargetProperty == null ? "" : this.TargetProperty.ID;
        }

        public override string GetValueType()
        {
            return this.TargetProperty == null ? "" : this.TargetProperty.ValueType;
        }

        public override bool IsElementValid(ref string ValidationErrorMessage)
        {
            // A binding without a property or property ID fails here, and the base checks are then
            // not run.
            if (this.TargetProperty == null || string.IsNullOrEmpty(this.TargetProperty.ID))
            {
                ValidationErrorMessage += "\r\nA property binding needs the property it is bound to.";
                return false;
            }
            return base.IsElementValid(ref ValidationErrorMessage);
        }
    }
}
