/*
 * Stores only a type name and generates an object creation of that type with no arguments. The
 * name is written and read as a ValueType attribute on a NewInstanceValue node under the base's
 * node. GetValue gives a readable form: ValueType "System.Text.StringBuilder" shows as "new
 * System.Text.StringBuilder".
 */
using System.CodeDom;
using System.Xml;

namespace ZALDETIA.EDMLCore.Elements.Value
{
    /// <summary>
    /// A new instance of the value's type, made with its constructor that takes no arguments.
    /// </summary>
    public class NewInstanceValue : AValue
    {
        public new const string EDMLRootNodeName = "NewInstanceValue";

        private string sValueType = "";

        public NewInstanceValue() { }

        public NewInstanceValue(string NewValueType)
        {
            sValueType = NewValueType;
        }

        public string ValueType
        {
            get { return sValueType; }
            set { sValueType = value; OnPropertyChanged("ValueType"); }
        }

        public override ValueTypes Type
        {
            get { return ValueTypes.NewInstance; }
        }

        public override void Copy(object SourceObject)
        {
            base.Copy(SourceObject);
            this.sValueType = ((NewInstanceValue)SourceObject).sValueType;
        }

        public override void DeepCopy(object SourceObject)
        {
            // With only a string of its own, DeepCopy does the same as Copy beyond the base part.
            base.DeepCopy(SourceObject);
            this.sValueType = ((NewInstanceValue)SourceObject).sValueType;
        }

        public override void LoadFromEDML(XmlElement SourceNode)
        {
            if (SourceNode.ParentNode != null && SourceNode.ParentNode.NodeType == XmlNodeType.Element)
                base.LoadFromEDML((XmlElement)SourceNode.ParentNode);
            // A node of another name leaves ValueType as it was, so only the base data is loaded.
            if (SourceNode.Name == EDMLRootNodeName)
                this.ValueType = SourceNode.GetAttribute("ValueType");
        }

        public override XmlElement GenerateEDML(XmlDocument ParentDocument, XmlNode ParentNode)
        {
            XmlElement NewNode = base.GenerateEDML(ParentDocument, ParentNode);
            XmlElement Me = ParentDocument.CreateElement(EDMLRootNodeName);
            Me.SetAttribute("ValueType", this.ValueType);
            NewNode.AppendChild(Me);
            return NewNode;
        }

        public override CodeExpression GenerateExpression()
        {
            // A name that CoreRoutines resolves to a Type is referenced through that Type.
            // Otherwise the name text is used as is, so a type unknown at this point still yields
            // a creation expression.
            System.Type oType = CoreRoutines.GetTypeFromName(this.ValueType);
            return new CodeObjectCreateExpression(oType != null ? new CodeTypeReference(oType) : new CodeTypeReference(this.ValueType));
        }

        public override string GetValue()
        {
            return "new " + this.ValueType;
        }

        public override string GetValueType()
        {
            return this.ValueType;
        }

        public override bool IsElementValid(ref string ValidationErrorMessage)
        {
            // An empty type name is the one failure and adds one message; any other name passes,
            // whether it resolves or not.
            if (string.IsNullOrEmpty(this.ValueType))
            {
                ValidationErrorMessage += "\r\nValue type needs to be specified for a new instance value.";
                return false;
            }
            return true;
        }
    }
}
