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
