using System;
using System.CodeDom;
using System.Xml;

using ZALDETIA.EDMLCore.Elements;
using ZALDETIA.EDMLCore.Elements.Value;

namespace ZALDETIA.EDMLCore.Elements.Value.FormulaVariable
{
    /// <summary>
    /// Root abstract class for formula variables.
    /// </summary>
    public abstract class AFormulaVariable : AEDMLElement
    {
        /// <summary>
        /// Specifies the name of the root node of an EDML document to translate this class to.
        /// </summary>
        public const string EDMLRootNodeName = "FormulaVariable";

        /// <summary>
        /// Creates a <see cref="ZALDETIA.EDMLCore.Elements.Value.FormulaVariable.AFormulaVariable"/> object from an EDML node.
        /// </summary>
        /// <param name="SourceNode">The source EDML node to create the object from.</param>
        /// <returns>A new property.</returns>
        /// <remarks>Does not create a deep copy of the node.</remarks>
        /// <exception cref="System.Exception">Thrown if the input XML file is incomplete or invalid.</exception>
        public static AFormulaVariable GetFromEDML(XmlElement SourceNode)
        {
            // The result stays null when the node name does not match, when the Type attribute is
            // missing, or when the type parses to something other than a handled variable type.
            AFormulaVariable Target = null;

            if (SourceNode.Name == EDMLRootNodeName)
            {
                XmlAttribute TypeNode = SourceNode.GetAttributeNode("Type");
                if (TypeNode != null)
                {
                    try
                    {
                        // Enum.Parse throws on an unknown type name. That exception, and any error
                        // thrown while loading, is wrapped in a general Exception with the cause
                        // kept as the inner exception.
                        FormulaVariableTypes VariableType = (FormulaVariableTypes)Enum.Parse(typeof(FormulaVariableTypes), TypeNode.Value);
                        switch (VariableType)
                        {
                            case FormulaVariableTypes.StandardFormulaVariable:
                                Target = new StandardFormulaVariable();
                                // The subclass loads from the first child element and walks back
                                // up to this node for the base attributes. A first child that is
                                // not an element causes a cast failure, which is then wrapped.
                                Target.LoadFromEDML((XmlElement)SourceNode.FirstChild);
                                break;
                        }
                    }
                    catch (Exception err)
                    {
                        throw new Exception("Error occured while parsing XML document", err);
                    }
                }
            }
            return Target;
        }

        #region Constructors & Variables

        /// <summary>
        /// The ID starts as an empty string so that the Length check in IsElementValid does not
        /// fail on null.
        /// </summary>
        private string sID = "";

        /// <summary>
        /// Initializes a new formula variable.
        /// </summary>
        public AFormulaVariable()
            : base()
        {

        }

        /// <summary>
        /// Initializes a new formula variable.
        /// </summary>
        /// <param name="NewID">The ID to set the parameter to.</param>
        public AFormulaVariable(string NewID)
            : this()
        {
            sID = NewID;
        }
        #endregion Constructors & Variables

        #region Properties

        /// <summary>
        /// The ID of the property.  Represents the unique ID of the property.
        /// </summary>
        public string ID
        {
            get { return sID; }
            set { sID = value; OnPropertyChanged("ID"); }
        }

        /// <summary>
        /// Gets the type denoting a property.
        /// </summary>
        /// <remarks>
        /// All inheriting classes should return their corrisponding type, please see the <see cref="ZALDETIA.EDMLCore.Elements.Value.FormulaVariable.FormulaVariableTypes"/>
        /// enumeration for more information.
        /// </remarks>
        public virtual FormulaVariableTypes Type
        {
            get { return FormulaVariableTypes.NotSpecified; }
        }
        #endregion Properties

        #region Inheritable Functions

        /// <summary>
        /// Generates the prestatements for the referencing formula variable.
        /// </summary>
        /// <returns>The prestatements.</returns>
        public virtual CodeStatementCollection GeneratePreStatements()
        {
            return new CodeStatementCollection();
        }

        /// <summary>
        /// Generates the poststatements for the referencing formula variable.
        /// </summary>
        /// <returns>The poststatements.</returns>
        public virtual CodeStatementCollection GeneratePostStatements()
        {
            return new CodeStatementCollection();
        }

        /// <summary>
        /// Generates the declaration statement to declare a variable.
        /// </summary>
        /// <returns>The variable declaration statement.</returns>
        public virtual CodeStatement GenerateDeclarationStatement()
        {
            // The base class declares nothing, and callers must allow for a null statement.
            return null;
        }
        #endregion Inheritable Functions

        #region Required AEDMLElement Members

        /// <summary>
        /// Gets the type denoting an EDML element.
        /// </summary>
        /// <remarks>
        /// All inheriting classes should return their corrisponding type, please see the <see cref="ZALDETIA.EDMLCore.Elements.EDMLElementTypes"/>
        /// enumeration for more information.
        /// </remarks>
        public override EDMLElementTypes EDMLElementType
        {
            get { return EDMLElementTypes.FormulaVariable; }
        }

        /// <summary>
        /// Copies data from the source object unto this object.
        /// </summary>
        /// <param name="SourceObject">The source object with the data to copy.</param>
        public override void Copy(object SourceObject)
        {
            base.Copy(SourceObject);
            AFormulaVariable TypedObject = (AFormulaVariable)SourceObject;
            this.sID = TypedObject.sID;
        }

        /// <summary>
        /// Copies data from the source object unto this object, making a deep copy of the contained properties.
        /// </summary>
        /// <param name="SourceObject">The source object with the data to copy.</param>
        public override void DeepCopy(object SourceObject)
        {
            base.DeepCopy(SourceObject);
            AFormulaVariable TypedObject = (AFormulaVariable)SourceObject;
            this.sID = TypedObject.sID;
        }

        /// <summary>
        /// Loads the object from an EDML XmlElement.
        /// </summary>
        /// <remarks>
        /// This function expects the EDML XmlElement to be of the root node type "FormulaVariable".
        /// </remarks>
        /// <param name="SourceNode">The XmlElement to load the values from.</param>
        public override void LoadFromEDML(XmlElement SourceNode)
        {
            //Load the base class
            if (SourceNode.ParentNode != null && SourceNode.ParentNode.NodeType == XmlNodeType.Element)
            {
                // The parent element is read by the AEDMLElement base load, following the same
                // nested layout that GenerateEDML writes.
                base.LoadFromEDML((XmlElement)SourceNode.ParentNode);
            }

            //Load this object
            if (SourceNode.Name == EDMLRootNodeName)
            {
                foreach (XmlAttribute Attribute in SourceNode.Attributes)
                {

                    switch (Attribute.Name)
                    {
                        case "ID":
                            this.ID = Attribute.Value;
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
            // This is the outer node of the nesting. The Type attribute written here is what
            // GetFromEDML uses to pick the subclass when reading the document back.
            XmlElement NewNode = ParentDocument.CreateElement(EDMLRootNodeName);
            NewNode.SetAttribute("ID", this.ID);
            NewNode.SetAttribute("Type", this.Type.ToString());
            return NewNode;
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
                // The ID is checked only when the base validation passes, so a base failure skips
                // the ID message.
                if (this.ID.Length <= 0)
                {
                    ValidationErrorMessage += "\r\nID needs to be specified for a formula variable.";
                    ReturnValue = false;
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
