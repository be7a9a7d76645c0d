using System;
using System.CodeDom;
using System.Xml;

using ZALDETIA.EDMLCore.Elements;
using ZALDETIA.EDMLCore.Elements.Value;
using ZALDETIA.EDMLCore.Elements.Mutator;


namespace ZALDETIA.EDMLCore.Elements.Property
{
    /// <summary>
    /// Abstract class for properties.
    /// </summary>
    public abstract class AProperty : AEDMLElement
    {
        /// <summary>
        /// Specifies the name of the root node of an EDML document to translate this class to.
        /// </summary>
        public const string EDMLRootNodeName = "Property";

        /// <summary>
        /// The delegate that is called when a function needs to have a definition of a virtual value.
        /// </summary>
        /// <param name="PropertyID">The property ID of the value we need.</param>
        /// <returns>The string value represented by the virtual value.</returns>
        /// <remarks>This is need so derived classes can look up the real name/value of a virtual value.</remarks>
        public delegate string GetRequestedVirtualValueDelegate(string PropertyID);

        /// <summary>
        /// The delegate that is called when a function needs to have a definition of a virtual value.
        /// </summary>
        public GetRequestedVirtualValueDelegate GetRequestedVirtualValue;

        /// <summary>
        /// Creates a <see cref="ZALDETIA.EDMLCore.Elements.Property.AProperty"/> object from an EDML node.
        /// </summary>
        /// <param name="SourceNode">The source EDML node to create the object from.</param>
        /// <returns>A new property.</returns>
        /// <exception cref="System.Exception">Thrown if the input XML file is incomplete or invalid.</exception>
        public static AProperty GetFromEDML(XmlElement SourceNode)
        {
            AProperty Target = null;

            // The result stays null when the node name does not match, when the Type attribute is
            // missing, or when the type parses to an unhandled property type. Errors are wrapped
            // in a general Exception.
            if (SourceNode.Name == EDMLRootNodeName)
            {
                XmlAttribute TypeNode = SourceNode.GetAttributeNode("Type");
                if (TypeNode != null)
                {
                    try
                    {
                        PropertyTypes PropertyType = (PropertyTypes)Enum.Parse(typeof(PropertyTypes), TypeNode.Value);
                        switch (PropertyType)
                        {
                            case PropertyTypes.StandardProperty:
                                Target = new StandardProperty();
                                // Each subclass loads from the first child element and walks back
                                // up to this node for ID and ValueType.
                                Target.LoadFromEDML((XmlElement)SourceNode.FirstChild);
                                break;
                            case PropertyTypes.CustomProperty:
                                Target = new CustomProperty();
                                Target.LoadFromEDML((XmlElement)SourceNode.FirstChild);
                                break;
                            case PropertyTypes.GenericProperty:
                                Target = new GenericProperty();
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
        /// Both fields start as empty strings, so the Length checks in IsElementValid are safe on a
        /// fresh instance.
        /// </summary>
        private string sID = "";
        private string sValueType = "";

        /// <summary>
        /// Initializes a new property.
        /// </summary>
        public AProperty()
            : base()
        {
            
        }

        /// <summary>
        /// Initializes a new property.
        /// </summary>
        /// <param name="NewID">The ID to set the property to.</param>
        public AProperty(string NewID)
            : this()
        {
            sID = NewID;
        }

        /// <summary>
        /// Initializes a new property.
        /// </summary>
        /// <param name="NewID">The ID to set the property to.</param>
        /// <param name="NewValueType">The value type of the property.</param>
        public AProperty(string NewID, string NewValueType)
            : this(NewID)
        {
            sValueType = NewValueType;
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
        /// The type of the value held by the property.
        /// </summary>
        public string ValueType
        {
            get { return sValueType; }
            set { sValueType = value; OnPropertyChanged("ValueType"); }
        }


        /// <summary>
        /// Returns the virtual value attached to this property instance.
        /// </summary>
        /// <returns>The virtual value or "" if none is found.</returns>
        public string GetVirtualValue()
        {
            if (this.GetRequestedVirtualValue != null)
            {
                // The lookup is done through a delegate that the owner supplies, keyed by this
                // property's ID.
                return GetRequestedVirtualValue(this.ID);
            }
            else
            {
                // With no delegate attached, the result is the empty string rather than null.
                return "";
            }
        }

        /// <summary>
        /// This function converts the type of property instance into a property instance of the desired type.
        /// </summary>
        /// <param name="NewType">The new property type.</param>
        /// <returns>The new instance of the property.</returns>
        public AProperty ConvertType(PropertyTypes NewType)
        {
            // The result is a new object. UniqueID, ID and ValueType are carried over, and the
            // type-specific parts are reset to defaults. An unhandled type returns null.
            AProperty NewProperty = null;
            switch (NewType)
            {
                case PropertyTypes.StandardProperty:
                    NewProperty = new StandardProperty();
                    // UniqueID is kept so the converted property can stand in for the original.
                    NewProperty.UniqueID = this.UniqueID;
                    NewProperty.ID = this.ID;
                    NewProperty.ValueType = this.ValueType;
                    ((StandardProperty)NewProperty).FieldName = "s" + this.ID;
                    ((StandardProperty)NewProperty).DefaultValue = new StaticValue("-1", NewProperty.ValueType);
                    break;
                case PropertyTypes.CustomProperty:
                    NewProperty = new CustomProperty();
                    NewProperty.UniqueID = this.UniqueID;
                    NewProperty.ID = this.ID;
                    NewProperty.ValueType = this.ValueType;
                    ((CustomProperty)NewProperty).GetValue = new StaticValue("-1", NewProperty.ValueType);
                    ((CustomProperty)NewProperty).SetMutator = new BlankMutator();
                    break;
                case PropertyTypes.GenericProperty:
                    NewProperty = new GenericProperty();
                    NewProperty.UniqueID = this.UniqueID;
                    NewProperty.ID = this.ID;
                    // A generic property has no extra members, so only the shared fields are set.
                    NewProperty.ValueType = this.ValueType;
                    break;
            }
            return NewProperty;
        }
        #endregion Properties


        #region Inheritable Data Accessing/Mutating Functions

        /// <summary>
        /// Gets the type denoting a property.
        /// </summary>
        /// <remarks>
        /// All inheriting classes should return their corrisponding type, please see the <see cref="ZALDETIA.EDMLCore.Elements.Property.PropertyTypes"/>
        /// enumeration for more information.
        /// </remarks>
        public virtual PropertyTypes Type
        {
            get { return PropertyTypes.NotSpecified; }
        }
        #endregion Inheritable Data Accessing/Mutating Functions

        #region Inheritable Functions
        /// <summary>
        /// Generates the property portion of a property member.
        /// </summary>
        /// <returns>The generated property member.</returns>
        public virtual CodeMemberProperty GeneratePropertyMember()
        {
            return null;
        }

        /// <summary>
        /// Generates the field portion of a property member.
        /// </summary>
        /// <returns>The generated property member.</returns>
        public virtual CodeMemberField GenerateFieldMemeber()
        {
            return null;
        }

        /// <summary>
        /// Generates the prestatements within the field accessor portions of the class.
        /// </summary>
        /// <returns>The generated statement collection.</returns>
        public virtual CodeStatementCollection GenerateFieldMemeberPreStatements()
        {
            return new CodeStatementCollection();
        }

        /// <summary>
        /// Generates the poststatements within the field accessor portions of the class.
        /// </summary>
        /// <returns>The generated statement collection.</returns>
        public virtual CodeStatementCollection GenerateFieldMemeberPostStatements()
        {
            return new CodeStatementCollection();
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
            get { return EDMLElementTypes.Property; }
        }

        /// <summary>
        /// Copies data from the source object unto this object.
        /// </summary>
        /// <param name="SourceObject">The source object with the data to copy.</param>
        public override void Copy(object SourceObject)
        {
            base.Copy(SourceObject);
            AProperty TypedObject = (AProperty)SourceObject;
            this.sID = TypedObject.sID;
            this.sValueType = TypedObject.sValueType;
        }

        /// <summary>
        /// Copies data from the source object unto this object, making a deep copy of the contained properties.
        /// </summary>
        /// <param name="SourceObject">The source object with the data to copy.</param>
        public override void DeepCopy(object SourceObject)
        {
            base.DeepCopy(SourceObject);
            AProperty TypedObject = (AProperty)SourceObject;
            this.sID = TypedObject.sID;
            this.sValueType = TypedObject.sValueType;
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
            // Checks run in a fixed order: ID present, then not reserved, then no spaces, then
            // value type present. Only the first failure adds a message.
            if (this.ID.Length > 0)
            {
                if (CoreRoutines.IsPropertyNameOverridable(this.ID))
                {
                    ValidationErrorMessage += "\r\nProperty ID is reserved by the base ADP class.  It cannot be used.";
                    return false;
                }
                else if (this.ID.Contains(" "))
                {
                    ValidationErrorMessage += "\r\nProperty IDs cannot contain spaces.";
                    return false;
                }
            }
            else
            {
                ValidationErrorMessage += "\r\nID needs to be specified for property.";
                return false;
            }

            if (this.ValueType.Length <= 0)
            {
                ValidationErrorMessage += "\r\nValue type needs to be specified for property.";
                return false;
            }
            return true;
        }

        /// <summary>
        /// Loads the object from an EDML XmlElement.
        /// </summary>
        /// <remarks>
        /// This function expects the EDML XmlElement to be of the root node type "Property".
        /// </remarks>
        /// <param name="SourceNode">The XmlElement to load the values from.</param>
        public override void LoadFromEDML(XmlElement SourceNode)
        {
            //Load the base class
            if (SourceNode.ParentNode != null && SourceNode.ParentNode.NodeType == XmlNodeType.Element)
            {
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
                        case "ValueType":
                            this.ValueType = Attribute.Value;
                            break;
                    }
                }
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
            // This is the outer node that subclasses append their own element to. Its Type
            // attribute selects the subclass when the document is loaded.
            XmlElement NewNode = ParentDocument.CreateElement(EDMLRootNodeName);
            NewNode.SetAttribute("ID", this.ID);
            NewNode.SetAttribute("Type", this.Type.ToString());
            NewNode.SetAttribute("ValueType", this.ValueType);

            return NewNode;
        }
        #endregion Required AEDMLElement Members
    }
}
