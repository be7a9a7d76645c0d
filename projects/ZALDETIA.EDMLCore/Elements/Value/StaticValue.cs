using System;
using System.CodeDom;
using System.CodeDom.Compiler;
using System.Reflection;
using System.Xml;


namespace ZALDETIA.EDMLCore.Elements.Value
{
    /// <summary>
    /// Simple value object whos value remains constant
    /// </summary>
    public class StaticValue : AValue
    {
        /// <summary>
        /// Specifies the name of the root node of an EDML document to translate this class to.
        /// </summary>
        public const string EDMLRootNodeName = "StaticValue";

        #region Constructors & Variables

        /// <summary>
        /// Both fields start as empty strings rather than null, so the Length checks in
        /// IsElementValid hold on a freshly built instance.
        /// </summary>
        private string sValue = "";
        private string sValueType = "";

        /// <summary>
        /// Initializes a new static value.
        /// </summary>
        public StaticValue() : base()
        {

        }

        /// <summary>
        /// Initializes a new static value.
        /// </summary>
        /// <param name="NewValue">The value of the static value.</param>
        public StaticValue(string NewValue)
            : this()
        {
            sValue = NewValue;
        }

        /// <summary>
        /// Initializes a new static value.
        /// </summary>
        /// <param name="NewValue">The value of the static value.</param>
        /// <param name="NewValueType">The type of the static value.</param>
        public StaticValue(string NewValue, string NewValueType)
            : this(NewValue)
        {
            sValueType = NewValueType;
        }
        #endregion Constructors & Variables

        #region Properties

        /// <summary>
        /// Gets or sets the value of this object.
        /// </summary>
        public string Value
        {
            get { return sValue; }
            set { sValue = value; OnPropertyChanged("Value"); }
        }

        /// <summary>
        /// Gets or sets the type of this value.
        /// </summary>
        public string ValueType
        {
            get { return sValueType; }
            set { sValueType = value; OnPropertyChanged("ValueType"); }
        }
        #endregion Properties

        #region Required AEDMLElement Members

        /// <summary>
        /// Gets the type denoting a property.
        /// </summary>
        /// <remarks>
        /// All inheriting classes should return their corrisponding type, please see the <see cref="ZALDETIA.EDMLCore.Elements.Value.ValueTypes"/>
        /// enumeration for more information.
        /// </remarks>
        public override ValueTypes Type
        {
            get { return ValueTypes.StaticValue; }
        }

        /// <summary>
        /// Duplicates this object and returns a new instance of it.
        /// </summary>
        /// <returns>A shallow copy.</returns>
        public override object Clone()
        {
            // Clone and DeepClone copy the same two strings, because this class holds no
            // references to copy deeper.
            StaticValue NewItem = new StaticValue();
            NewItem.Copy(this);
            return NewItem;
        }

        /// <summary>
        /// Duplicates this object and returns a new instance of it.
        /// </summary>
        /// <returns>A deep copy.</returns>
        public override object DeepClone()
        {
            StaticValue NewItem = new StaticValue();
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
            StaticValue TypedObject = (StaticValue)SourceObject;
            this.sValue = TypedObject.sValue;
            this.sValueType = TypedObject.sValueType;
        }

        /// <summary>
        /// Copies data from the source object unto this object.
        /// </summary>
        /// <param name="SourceObject">The source object with the data to copy.</param>
        public override void DeepCopy(object SourceObject)
        {
            base.DeepCopy(SourceObject);
            StaticValue TypedObject = (StaticValue)SourceObject;
            this.sValue = TypedObject.sValue;
            this.sValueType = TypedObject.sValueType;
        }

        /// <summary>
        /// Loads the object from an EDML XmlElement.
        /// </summary>
        /// <remarks>
        /// This function expects the EDML XmlElement to be of the root node type "StaticValue".
        /// </remarks>
        /// <param name="SourceNode">The XmlElement to load the values from.</param>
        public override void LoadFromEDML(XmlElement SourceNode)
        {
            //Load the base class
            if (SourceNode.ParentNode != null && SourceNode.ParentNode.NodeType == XmlNodeType.Element)
            {
                // The EDML layout nests this element inside the node written by the base class, so
                // the base attributes are read from the parent element before this node's own
                // attributes.
                base.LoadFromEDML((XmlElement)SourceNode.ParentNode);
            }

            //Load this object
            if (SourceNode.Name == StaticValue.EDMLRootNodeName)
            {
                // Attributes other than Value and ValueType are ignored, and a missing attribute
                // leaves the current field unchanged.
                foreach (XmlAttribute Attribute in SourceNode.Attributes)
                {
                    switch (Attribute.Name)
                    {
                        case "Value":
                            this.Value = Attribute.Value;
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
            // The base class builds the outer node and this element is appended inside it, which
            // is the parent-then-child nesting that LoadFromEDML walks back up.
            XmlElement NewNode = base.GenerateEDML(ParentDocument, ParentNode);

            XmlElement Me = ParentDocument.CreateElement(StaticValue.EDMLRootNodeName);
            Me.SetAttribute("Value", this.Value);
            Me.SetAttribute("ValueType", this.ValueType);

            NewNode.AppendChild(Me);

            return NewNode;
        }

        /// <summary>
        /// Generates CodeDOM code that can be used to create the expression that this class represents.
        /// </summary>
        /// <returns>CodeDOM code that can be compiled to a CodeDOM expression object.</returns>
        /// <remarks>
        /// <para>
        /// This function is used to generated scripts from EDML.  Inheriting classes should override this
        /// function and return a CodeDom expression that captures the representation of the object.
        /// Usually this will be a few lines of code that create a new instance of thies class, and set
        /// all the needed invormation.
        /// </para>
        /// </remarks>
        public override CodeExpression GenerateExpression()
        {
            // This untyped literal is used only on the cast fallback paths below.
            CodePrimitiveExpression NewValue = new CodePrimitiveExpression(this.Value);
            Type TypeInfo = CoreRoutines.GetTypeFromName(this.ValueType);
            if (TypeInfo != null)
            {
                // String, float, double and int are emitted as typed literals, so Value must parse
                // in that type or Parse throws a FormatException here. For example, ValueType
                // float with Value "2.5" gives the literal 2.5f.
                if (TypeInfo == typeof(string))
                {
                    return new CodePrimitiveExpression(this.Value);
                }
                if (TypeInfo == typeof(float))
                {
                    return new CodePrimitiveExpression(float.Parse(this.Value));
                }
                if (TypeInfo == typeof(double))
                {
                    return new CodePrimitiveExpression(double.Parse(this.Value));
                }
                if (TypeInfo == typeof(int))
                {
                    return new CodePrimitiveExpression(int.Parse(this.Value));
                }
                // A type that resolves but is not one of the four handled types is emitted as the
                // string literal cast to ValueType.
                return CoreRoutines.GenerateTypeCastExpression(NewValue, this.ValueType);
            }
            else
            {
                // A type name that does not resolve still gets a cast, so the generated code
                // depends on that name being valid in the target language.
                return CoreRoutines.GenerateTypeCastExpression(NewValue, this.ValueType);
            }
        }

        /// <summary>
        /// Generates CodeDOM code that can be used to create the expression that this class represents.
        /// And returns the value statically cast as a double.
        /// </summary>
        /// <returns>CodeDOM code that can be compiled to a CodeDOM expression object.</returns>
        /// <remarks>
        /// <para>
        /// This function is used to generated scripts from EDML.  Inheriting classes should override this
        /// function and return a CodeDom expression that captures the representation of the object.
        /// Usually this will be a few lines of code that create a new instance of thies class, and set
        /// all the needed invormation.
        /// </para>
        /// </remarks>
        public override CodeExpression GenerateExpressionAsDouble()
        {
            // The numeric types are widened to double at generation time. For example, int "3"
            // becomes the literal 3.0.
            Type TypeInfo = CoreRoutines.GetTypeFromName(this.ValueType);
            if (TypeInfo != null)
            {
                if (TypeInfo == typeof(double))
                {
                    return new CodePrimitiveExpression(double.Parse(this.Value));
                }
                if (TypeInfo == typeof(float))
                {
                    return new CodePrimitiveExpression((double)Single.Parse(this.Value));
                }
                if (TypeInfo == typeof(int))
                {
                    return new CodePrimitiveExpression((double)Int32.Parse(this.Value));
                }
            }
            // Any other type, or one that does not resolve, falls back to the base class
            // behaviour.
            return base.GenerateExpressionAsDouble();
        }

        /// <summary>
        /// Generates a statement that returns the expression this value represents.
        /// </summary>
        /// <returns>The return statement.</returns>
        public override CodeStatement GenerateReturnStatement()
        {
            return new CodeMethodReturnStatement(this.GenerateExpression());
        }

        /// <summary>
        /// Gets a string containing the type of the values generated by this class.
        /// </summary>
        /// <returns>A string containing the type of the values generated by this class.</returns>
        public override string GetValueType()
        {
            return this.ValueType;
        }

        /// <summary>
        /// Gets the static value of the item.
        /// </summary>
        /// <returns>The static value.</returns>
        public override string GetValue()
        {
            return this.Value;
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
            // An empty value always fails, whatever the type.
            if (this.sValue.Length > 0)
            {
                // Each numeric branch returns true on a successful parse. On failure it falls
                // through to the final message, so two messages are appended.
                if (CoreRoutines.GetTypeFromName(ValueType) == typeof(float))
                {
                    float TestParse = 0f;
                    if (float.TryParse(this.Value, out TestParse))
                    {
                        return true;
                    }
                    else
                    {
                        ValidationErrorMessage += "\r\nThe value is not in correct numeric format.";
                    }
                }
                else if (CoreRoutines.GetTypeFromName(ValueType) == typeof(double))
                {
                    double TestParse = 0f;
                    if (double.TryParse(this.Value, out TestParse))
                    {
                        return true;
                    }
                    else
                    {
                        ValidationErrorMessage += "\r\nThe value is not in correct numeric format.";
                    }
                }
                else if (CoreRoutines.GetTypeFromName(ValueType) == typeof(int))
                {
                    int TestParse = 0;
                    if (int.TryParse(this.Value, out TestParse))
                    {
                        return true;
                    }
                    else
                    {
                        ValidationErrorMessage += "\r\nThe value is not in correct numeric format.";
                    }
                }
                else
                {
                    // A non-numeric value needs only a non-empty type name and is not checked
                    // further.
                    if (ValueType.Length > 0)
                    {
                        return true;
                    }
                    else
                    {
                        ValidationErrorMessage += "\r\nValue type needs to be specified for a static value.";
                        return false;
                    }
                }
            }
            ValidationErrorMessage += "\r\nValue needs to be specified for static value.";
            return false;
        }

        #endregion Required AEDMLElement Members
    }
}
