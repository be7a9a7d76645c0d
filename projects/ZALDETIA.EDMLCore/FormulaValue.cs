/*
 * Holds a formula's text, the type it yields and its variables, and turns them into CodeDOM for a
 * generated script and into EDML for storage. Code generation comes in three parts.
 * GeneratePreStatements emits each variable's setup and declaration ahead of the statement that
 * uses the value. GenerateExpression then puts the formula text in verbatim as a snippet.
 * GeneratePostStatements emits the variables' post-statements after it. LoadFromEDML and
 * GenerateEDML mirror each other: the base's node wraps a FormulaValue node that carries the
 * attributes and has one child per variable.
 */
using System.CodeDom;
using System.Collections.Generic;
using System.Xml;
using ZALDETIA.EDMLCore.Elements.Value.FormulaVariable;

namespace ZALDETIA.EDMLCore.Elements.Value
{
    /// <summary>
    /// A value computed by a formula (an expression in the script's language) over its variables:
    /// each variable is declared before the formula, under its ID, and the formula is cast to the
    /// value's type.
    /// </summary>
    public class FormulaValue : AValue
    {
        public new const string EDMLRootNodeName = "FormulaValue";

        /// <summary>
        /// Formula and type start empty rather than null, so IsElementValid flags an unset value
        /// and GenerateEDML writes empty attributes.
        /// </summary>
        private string sFormula = "";
        private string sValueType = "";
        private List<AFormulaVariable> oVariables = new List<AFormulaVariable>();

        public FormulaValue() { }

        public FormulaValue(string NewFormula, string NewValueType)
        {
            sFormula = NewFormula;
            sValueType = NewValueType;
        }

        public string Formula
        {
            get { return sFormula; }
            set { sFormula = value; OnPropertyChanged("Formula"); }
        }

        public string ValueType
        {
            get { return sValueType; }
            set { sValueType = value; OnPropertyChanged("ValueType"); }
        }

        /// <summary>
        /// There is only a getter: callers edit this list in place, while Copy and DeepCopy replace
        /// it and LoadFromEDML clears it.
        /// </summary>
        public List<AFormulaVariable> Variables
        {
            get { return oVariables; }
        }

        public override ValueTypes Type
        {
            get { return ValueTypes.Formula; }
        }

        /// <summary>
        /// Fields are set directly, so no change notifications are raised. The new list holds the
        /// same variable objects as the source, so editing a variable affects both values, while
        /// adding to either list does not.
        /// </summary>
        public override void Copy(object SourceObject)
        {
            base.Copy(SourceObject);
            FormulaValue TypedObject = (FormulaValue)SourceObject;
            this.sFormula = TypedObject.sFormula;
            this.sValueType = TypedObject.sValueType;
            this.oVariables = new List<AFormulaVariable>(TypedObject.oVariables);
        }

        /// <summary>
        /// Unlike Copy, each variable is cloned through DeepClone, so the two values share no
        /// variable objects.
        /// </summary>
        public override void DeepCopy(object SourceObject)
        {
            base.DeepCopy(SourceObject);
            FormulaValue TypedObject = (FormulaValue)SourceObject;
            this.sFormula = TypedObject.sFormula;
            this.sValueType = TypedObject.sValueType;
            this.oVariables = new List<AFormulaVariable>();
            foreach (AFormulaVariable oVariable in TypedObject.oVariables)
                this.oVariables.Add((AFormulaVariable)oVariable.DeepClone());
        }

        /// <summary>
        /// The element passed in is this value's own node; the base data is read from its parent,
        /// which is the node base.GenerateEDML creates and this node sits under. Variables are
        /// cleared first so that loading into a used object does not add to the old ones, and child
        /// elements of other names are skipped.
        /// </summary>
        public override void LoadFromEDML(XmlElement SourceNode)
        {
            if (SourceNode.ParentNode != null && SourceNode.ParentNode.NodeType == XmlNodeType.Element)
                base.LoadFromEDML((XmlElement)SourceNode.ParentNode);
            if (SourceNode.Name == EDMLRootNodeName)
            {
                this.Formula = SourceNode.GetAttribute("Formula");
                this.ValueType = SourceNode.GetAttribute("ValueType");
                this.oVariables.Clear();
                foreach (XmlNode oNode in SourceNode.ChildNodes)
                    if (oNode is XmlElement && oNode.Name == AFormulaVariable.EDMLRootNodeName)
                        this.oVariables.Add(AFormulaVariable.GetFromEDML((XmlElement)oNode));
            }
        }

        /// <summary>
        /// This is the mirror of LoadFromEDML: the base's node gets a FormulaValue child with
        /// Formula and ValueType attributes and one element per variable in list order. The outer
        /// base node is returned, not the inner one.
        /// </summary>
        public override XmlElement GenerateEDML(XmlDocument ParentDocument, XmlNode ParentNode)
        {
            XmlElement NewNode = base.GenerateEDML(ParentDocument, ParentNode);
            XmlElement Me = ParentDocument.CreateElement(EDMLRootNodeName);
            Me.SetAttribute("Formula", this.Formula);
            Me.SetAttribute("ValueType", this.ValueType);
            foreach (AFormulaVariable oVariable in this.oVariables)
                Me.AppendChild(oVariable.GenerateEDML(ParentDocument, Me));
            NewNode.AppendChild(Me);
            return NewNode;
        }

        /// <summary>Each variable's own pre-statements, then its declaration under its ID.</summary>
        public override CodeStatementCollection GeneratePreStatements()
        {
            CodeStatementCollection oStatements = new CodeStatementCollection();
            foreach (AFormulaVariable oVariable in this.oVariables)
            {
                oStatements.AddRange(oVariable.GeneratePreStatements());
                CodeStatement oDeclaration = oVariable.GenerateDeclarationStatement();
                // A variable may give no declaration; then only its pre-statements are emitted.
                if (oDeclaration != null)
                    oStatements.Add(oDeclaration);
            }
            return oStatements;
        }

        public override CodeStatementCollection GeneratePostStatements()
        {
            CodeStatementCollection oStatements = new CodeStatementCollection();
            foreach (AFormulaVariable oVariable in this.oVariables)
                oStatements.AddRange(oVariable.GeneratePostStatements());
            return oStatements;
        }

        public override CodeExpression GenerateExpression()
        {
            // The formula goes out verbatim inside parentheses, so whatever
            // CoreRoutines.GenerateTypeCastExpression builds around it applies to the whole
            // formula; for example, "a + b" stays one operand as "(a + b)".
            return CoreRoutines.GenerateTypeCastExpression(new CodeSnippetExpression("(" + this.Formula + ")"), this.ValueType);
        }

        public override string GetValue()
        {
            return this.Formula;
        }

        public override string GetValueType()
        {
            return this.ValueType;
        }

        public override bool IsElementValid(ref string ValidationErrorMessage)
        {
            bool bValid = true;
            // Every check runs instead of stopping at the first failure, so one call gathers all
            // messages, each on its own line, including those of the variables.
            if (string.IsNullOrEmpty(this.Formula))
            {
                ValidationErrorMessage += "\r\nA formula needs to be specified for a formula value.";
                bValid = false;
            }
            if (string.IsNullOrEmpty(this.ValueType))
            {
                ValidationErrorMessage += "\r\nValue type needs to be specified for a formula value.";
                bValid = false;
            }
            foreach (AFormulaVariable oVariable in this.oVariables)
                if (!oVariable.IsElementValid(ref ValidationErrorMessage))
                    bValid = false;
            return bValid;
        }
    }
}
