/*
 * Stands for the setter's incoming value. GenerateExpression yields CodeDOM's set-value reference,
 * which C# writes as the value keyword, matching the "value" that GetValue shows. ValueType is
 * kept only for GetValueType and the EDML node; it plays no part in the generated expression.
 */
using System.CodeDom;
using System.Xml;

namespace ZALDETIA.EDMLCore.Elements.Value
{
    /// <summary>
    /// The value being set: in a property's set mutator, the value handed to the setter.
    /// </summary>
    public class SetValue : AValue
    {
        public new const string EDMLRootNodeName = "SetValue";

        private string sValueType = "";

        public SetValue() { }

        public SetValue(string NewValueType)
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
            get { return ValueTypes.SetValue; }
        }

        public override void Copy(object SourceObject)
        {
            base.Copy(SourceObject);
            // The type name is the only state of its own, so Copy and DeepCopy do the same here.
            this.sValueType = ((SetValue)SourceObject).sValueType;
        }

        public override void DeepCopy(object SourceObject)
        {
            base.DeepCopy(SourceObject);
            this.sValueType = ((SetValue)SourceObject).sValueType;
        }

        public override void LoadFromEDML(XmlElement SourceNode)
        {
            if (SourceNode.ParentNode != null && SourceNode.ParentNode.NodeType == XmlNodeType.Element)
                base.LoadFromEDML((XmlElement)SourceNode.ParentNode);
            // Base data comes from the parent node, as in the other values. A node of another name
            // sets only that base data.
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
            return new CodePropertySetValueReferenceExpression();
        }

        public override string GetValue()
        {
            return "value";
        }

        public override string GetValueType()
        {
            return this.ValueType;
        }
    }
}
