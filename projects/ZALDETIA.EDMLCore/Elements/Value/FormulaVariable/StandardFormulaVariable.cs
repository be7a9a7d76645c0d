using System;
using System.CodeDom;
using System.Collections.Generic;
using System.Xml;

using ZALDETIA.EDMLCore.Elements;
using ZALDETIA.EDMLCore.Elements.Value;


namespace ZALDETIA.EDMLCore.Elements.Value.FormulaVariable
{
    /// <summary>
    /// Provides a way of defining a variable in a formula
    /// </summary>
    public class StandardFormulaVariable : AFormulaVariable
    {
        /// <summary>
        /// Specifies the name of the root node of an EDML document to translate this class to.
        /// </summary>
        public const string EDMLRootNodeName = "StandardFormulaVariable";

        /// <summary>
        /// The value may be null. Every generation and validation path below checks for null before
        /// using it.
        /// </summary>
        private AValue oValue;

        #region Constructors
        /// <summary>
        /// Creates a new instance of this class.
        /// </summary>
        public StandardFormulaVariable()
            : base()
        {
            
        }

        /// <summary>
        /// Initializes a new formula variable.
        /// </summary>
        /// <param name="NewID">The ID to set the parameter to.</param>
        public StandardFormulaVariable(string NewID)
            : base(NewID)
        {

        }

        /// <summary>
        /// Initializes a new formula variable.
        /// </summary>
        /// <param name="NewID">The ID to set the parameter to.</param>
        /// <param name="NewValue">The value of this variable.</param>
        public StandardFormulaVariable(string NewID, AValue NewValue)
            : this(NewID)
        {
            this.oValue = NewValue;
        }
        #endregion Constructors

        #region Properties

        /// <summary>
        /// The value of the formula variable.
        /// </summary>
        public AValue Value
        {
            get { return oValue; }
            set { oValue = value; OnPropertyChanged("Value"); }
        }

        /// <summary>
        /// Gets the type denoting a property.
        /// </summary>
        /// <remarks>
        /// All inheriting classes should return their corrisponding type, please see the <see cref="ZALDETIA.EDMLCore.Elements.Value.FormulaVariable.FormulaVariableTypes"/>
        /// enumeration for more information.
        /// </remarks>
        public override FormulaVariableTypes Type
        {
            get
            {
                return FormulaVariableTypes.StandardFormulaVariable;
            }
        }
        #endregion Properties

        #region Required AEDMLElement Members

        /// <summary>
        /// Duplicates this object and returns a new instance of it.
        /// </summary>
        /// <returns>A shallow copy.</returns>
        public override object Clone()
        {
            StandardFormulaVariable NewItem = new StandardFormulaVariable();
            NewItem.Copy(this);
            return NewItem;
        }

        /// <summary>
        /// Duplicates this object and returns a new instance of it.
        /// </summary>
        /// <returns>A deep copy.</returns>
        public override object DeepClone()
        {
            StandardFormulaVariable NewItem = new StandardFormulaVariable();
            NewItem.DeepCopy(this);
            return NewItem;
        }

        /// <summary>
        /// Copies data from the source object unto this object.
        /// </summary>
        /// <param name="SourceObject">The source object with the data to copy.</param>
        public override void Copy(object SourceObject)
        {
            base.Copy(SourceObject);
            StandardFormulaVariable TypedObject = (StandardFormulaVariable)SourceObject;
            // A shallow copy shares the same AValue instance with the source, so edits to it show
            // in both objects.
            this.oValue = TypedObject.oValue;
        }

        /// <summary>
        /// Copies data from the source object unto this object, making a deep copy of the contained properties.
        /// </summary>
        /// <param name="SourceObject">The source object with the data to copy.</param>
        public override void DeepCopy(object SourceObject)
        {
            base.DeepCopy(SourceObject);
            StandardFormulaVariable TypedObject = (StandardFormulaVariable)SourceObject;
            // A deep copy clones the value, so the two variables no longer share it. A null value
            // stays null.
            this.oValue = TypedObject.oValue != null ? (AValue)TypedObject.oValue.DeepClone() : null;
        }

        /// <summary>
        /// Loads the object from an EDML XmlElement.
        /// </summary>
        /// <remarks>
        /// This function expects the EDML XmlElement to be of the root node type "StandardFormulaVariable".
        /// </remarks>
        /// <param name="SourceNode">The XmlElement to load the values from.</param>
        public override void LoadFromEDML(XmlElement SourceNode)
        {
            //Load the base class
            if (SourceNode.ParentNode != null && SourceNode.ParentNode.NodeType == XmlNodeType.Element)
            {
                // The parent element holds the ID attribute read by AFormulaVariable.
                base.LoadFromEDML((XmlElement)SourceNode.ParentNode);
            }

            //Load this object
            if (SourceNode.Name == StandardFormulaVariable.EDMLRootNodeName)
            {
                foreach (XmlNode Node in SourceNode.ChildNodes)
                {
                    switch (Node.Name)
                    {
                        case "VariableValue":
                            // Only the first child of VariableValue is read. If there are several
                            // VariableValue nodes, the last one wins.
                            this.Value = AValue.GetFromEDML((XmlElement)Node.FirstChild);
                            break;
                    }

                }//end foreach
            }
        }

        /// <summary>
        /// Generates an EDML document representing the current instance of the class.
        /// </summary>
        /// <param name="ParentDocument">The parent document to base the generation of this document upon.  The document
        /// will generally provide the functions needed to create the document.</param>
        /// <param name="ParentNode">If the element to be generated is a subnode of a parent node in the final document,
        /// then this node should be that parent node.  If no parent node exists, then this node and the node ParentDocument
        /// are the same and denote the root of an EDML document.</param>
        /// <returns>The generated XmlElement or NULL if the element cannot be generated.</returns>
        public override XmlElement GenerateEDML(XmlDocument ParentDocument, XmlNode ParentNode)
        {
            XmlElement NewNode = base.GenerateEDML(ParentDocument, ParentNode);

            XmlElement Me = ParentDocument.CreateElement(EDMLRootNodeName);
            // A null value writes no VariableValue node, so loading the document back leaves Value
            // null.
            if (this.Value != null)
            {
                XmlElement Container = ParentDocument.CreateElement("VariableValue");
                Container.AppendChild(this.Value.GenerateEDML(ParentDocument, Container));
                Me.AppendChild(Container);
            }

            NewNode.AppendChild(Me);
            return NewNode;
        }

        /// <summary>
        /// Generates the prestatements for the referencing formula variable.
        /// </summary>
        /// <returns>The prestatements.</returns>
        public override CodeStatementCollection GeneratePreStatements()
        {
            CodeStatementCollection State = new CodeStatementCollection();
            if (this.Value != null)
            {
                State.AddRange(this.Value.GeneratePreStatements());
            }
            return State;
        }

        /// <summary>
        /// Generates the declaration statement to declare a variable.
        /// </summary>
        /// <returns>The variable declaration statement.</returns>
        public override CodeStatement GenerateDeclarationStatement()
        {
            if (this.Value != null)
            {
                CodeVariableDeclarationStatement NewVariable = new CodeVariableDeclarationStatement();
                // The ID becomes the name of the generated local variable, so it must be a legal
                // identifier in the target language.
                NewVariable.Name = this.ID;

                // When the type name resolves, the variable is declared with the runtime type.
                // Otherwise the raw type name is written into the generated code.
                Type ValueType = CoreRoutines.GetTypeFromName(this.Value.GetValueType());
                if (ValueType != null)
                {
                    NewVariable.Type = new CodeTypeReference(ValueType);
                }
                else
                {
                    NewVariable.Type = new CodeTypeReference(this.Value.GetValueType());
                }
                NewVariable.InitExpression = this.Value.GenerateExpression();
                return NewVariable;
            }
            // No value means no declaration, so callers get null.
            return null;
        }

        /// <summary>
        /// Checks to see if this element is valid.
        /// </summary>
        /// <param name="ValidationErrorMessage">If the function returns false, then this string can contain a reason for failure.</param>
        /// <returns>True if the element is valid; otherwise false.</returns>
        /// <remarks>
        /// Some objects can only be input in certain modes, or have certain requirments on their properties to be valid.  This function should check
        /// these conditions and if they are not met, the object should return false, adding a validation message to the ValidationErrorMessage string if
        /// one can be specified.
        /// </remarks>
        public override bool IsElementValid(ref string ValidationErrorMessage)
        {
            bool ReturnValue = true;
            if (base.IsElementValid(ref ValidationErrorMessage))
            {
                // A null value is not treated as invalid, and only a present value is validated.
                if (this.Value != null)
                {
                    if (!this.Value.IsElementValid(ref ValidationErrorMessage))
                    {
                        ReturnValue = false;
                    }
                }
            }
            else
            {
                ReturnValue = false;
            }
            return ReturnValue;
        }
        #endregion Required AEDMLElement Members
    }
}
