using System;
using System.CodeDom;
using System.Xml;

namespace ZALDETIA.EDMLCore.Elements.Value
{
    /// <summary>
    /// A value of an element: a static value or a binding to one of the model's properties. It is
    /// written as a Value node naming its type, with the value's own node inside.
    /// </summary>
    public abstract class AValue : AEDMLElement
    {
        public const string EDMLRootNodeName = "Value";

        /// <summary>Makes the value that a Value node names; null for another node.</summary>
        public static AValue GetFromEDML(XmlElement SourceNode)
        {
            AValue oValue = null;
            if (SourceNode != null && SourceNode.Name == EDMLRootNodeName)
            {
                try
                {
                    switch ((ValueTypes)Enum.Parse(typeof(ValueTypes), SourceNode.GetAttribute("Type")))
                    {
                        case ValueTypes.StaticValue:
                            oValue = new StaticValue();
                            break;
                        case ValueTypes.PropertyBinding:
                            oValue = new PropertyBindingValue();
                            break;
                        case ValueTypes.Formula:
                            oValue = new FormulaValue();
                            break;
                        case ValueTypes.SetValue:
                            oValue = new SetValue();
                            break;
                        case ValueTypes.NewInstance:
                            oValue = new NewInstanceValue();
                            break;
                    }
                    if (oValue != null)
                        oValue.LoadFromEDML((XmlElement)SourceNode.FirstChild);
                }
                catch (Exception e)
                {
                    throw new Exception("Error occured while parsing XML document", e);
                }
            }
            return oValue;
        }

        public abstract ValueTypes Type { get; }

        /// <summary>
        /// A new value of the given kind in this one's place (same unique ID and value type), its
        /// own content reset; null for a kind that has no class.
        /// </summary>
        public AValue ConvertType(ValueTypes NewType)
        {
            AValue NewValue = null;
            switch (NewType)
            {
                case ValueTypes.StaticValue:
                    NewValue = new StaticValue("", GetValueType());
                    break;
                case ValueTypes.PropertyBinding:
                    NewValue = new PropertyBindingValue();
                    break;
                case ValueTypes.Formula:
                    NewValue = new FormulaValue("", GetValueType());
                    break;
                case ValueTypes.SetValue:
                    NewValue = new SetValue(GetValueType());
                    break;
                case ValueTypes.NewInstance:
                    NewValue = new NewInstanceValue(GetValueType());
                    break;
            }
            if (NewValue != null)
                NewValue.UniqueID = this.UniqueID;
            return NewValue;
        }

        public override EDMLElementTypes EDMLElementType
        {
            get { return EDMLElementTypes.Value; }
        }

        public abstract CodeExpression GenerateExpression();

        /// <summary>The value converted to double by the generated code.</summary>
        public virtual CodeExpression GenerateExpressionAsDouble()
        {
            return new CodeMethodInvokeExpression(new CodeTypeReferenceExpression(typeof(Convert)), "ToDouble", GenerateExpression());
        }

        /// <summary>The value converted to int by the generated code.</summary>
        public virtual CodeExpression GenerateExpressionAsInteger()
        {
            return new CodeMethodInvokeExpression(new CodeTypeReferenceExpression(typeof(Convert)), "ToInt32", GenerateExpression());
        }

        /// <summary>The value converted to string by the generated code.</summary>
        public virtual CodeExpression GenerateExpressionAsString()
        {
            return new CodeMethodInvokeExpression(new CodeTypeReferenceExpression(typeof(Convert)), "ToString", GenerateExpression());
        }

        public virtual CodeStatement GenerateReturnStatement()
        {
            return new CodeMethodReturnStatement(GenerateExpression());
        }

        public virtual CodeStatementCollection GeneratePreStatements()
        {
            return new CodeStatementCollection();
        }

        public virtual CodeStatementCollection GeneratePostStatements()
        {
            return new CodeStatementCollection();
        }

        public abstract string GetValue();

        public abstract string GetValueType();

        public override XmlElement GenerateEDML(XmlDocument ParentDocument, XmlNode ParentNode)
        {
            XmlElement oElement = ParentDocument.CreateElement(EDMLRootNodeName);
            oElement.SetAttribute("Type", this.Type.ToString());
            return oElement;
        }
    }
}
