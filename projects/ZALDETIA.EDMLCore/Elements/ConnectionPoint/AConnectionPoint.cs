using System;
using System.Xml;
using System.CodeDom;
using System.Drawing;

using ZALDETIA.EDMLCore.Elements.Point;
using ZALDETIA.EDMLCore.Elements.Value;

namespace ZALDETIA.EDMLCore.Elements.ConnectionPoint
{
    /// <summary>
    /// Provides a primitive class for a more complex connection point used in defining rigging for an element or connection points useful for align models in object scenes or models
    /// </summary>
    public abstract class AConnectionPoint : AEDMLElement
    {
        /// <summary>
        /// EDML XML root node name for import/export
        /// </summary>
        public const string EDMLRootNodeName = "ConnectionPoint";

        /// <summary>
        /// Factory method to create a new instance in memory from the specified serilize format, or null where a connection type could not be discovered for the descriptor
        /// </summary>
        /// <param name="SourceNode">Node to create an instance from</param>
        /// <example>
        /// <code>
        ///   &lt;ConnectionPoint Type="ConnectionPointType"&gt;
        ///     &lt;!-- Child node specific to ConnectionPoint Type -- &gt;
        ///   &lt;/ConnectionPoint&gt;
        /// </code>
        /// </example>
        public static AConnectionPoint GetFromEDML(System.Xml.XmlElement SourceNode)
        {
            AConnectionPoint oConnectionPoint = null;

            // Any other node name, or a missing Type attribute, yields null rather than an
            // exception.
            if (SourceNode.Name == EDMLRootNodeName)
            {
                XmlAttribute oTypeAttribute = SourceNode.GetAttributeNode("Type");

                if (oTypeAttribute != null)
                {
                    try
                    {
                        // Enum.Parse throws for names that are not members; that failure is
                        // wrapped in the exception below together with load errors.
                        switch ((ConnectionPointTypes)Enum.Parse(typeof(ConnectionPointTypes), oTypeAttribute.Value))
                        {
                            case ConnectionPointTypes.GenericConnectionPoint:
                                oConnectionPoint = new GenericConnectionPoint();
                                // The typed data sits in the first child of the ConnectionPoint
                                // element; the subclass then reads the shared ID and Point from
                                // that child's parent.
                                oConnectionPoint.LoadFromEDML((XmlElement)SourceNode.FirstChild);
                                break;

                            case ConnectionPointTypes.AnchorConnectionPoint:
                                oConnectionPoint = new AnchorConnectionPoint();
                                oConnectionPoint.LoadFromEDML((XmlElement)SourceNode.FirstChild);
                                break;
                        }
                    }
                    catch (Exception e)
                    {
                        // The original exception is kept as the inner exception, so the cause of a
                        // parse failure can still be traced.
                        throw new Exception("Error occured while parsing XML document", e);
                    }
                }
            }

            // A Type that parses but has no case here, such as NotSpecified, also returns null.
            return oConnectionPoint;
        }

        /// <summary>
        /// Public constructor of connection point object
        /// </summary>
        public AConnectionPoint()
        {
        }

        /// <summary>
        /// Id of the connection point
        /// </summary>
        private string sID = "";
        /// <summary>
        /// 2-Dimensional point of the connection point
        /// </summary>
        private TwoDimensionalPoint oPoint = new TwoDimensionalPoint();

        /// <summary>
        /// Initialization constructor of connection point object
        /// </summary>
        /// <param name="NewID">Name of the new connection point</param>
        /// <param name="NewPoint">Point of the new connection point</param>
        public AConnectionPoint(string NewID, TwoDimensionalPoint NewPoint) : this()
        {
            sID = NewID;
            // The point is stored by reference, not copied, so the caller and this object share
            // it.
            oPoint = NewPoint;
        }
        
        /// <summary>
        /// Id of the connection point
        /// </summary>
        public string ID
        {
            get { return sID; }
            set
            {
                if (sID != value)
                {
                    sID = value;

                    OnPropertyChanged("ID");
                }
            }
        }

        /// <summary>
        /// 2-Dimensional point of the connection point
        /// </summary>
        public TwoDimensionalPoint Point
        {
            get { return oPoint; }
            set 
            {
                if (oPoint != value)
                {
                    oPoint = value;

                    OnPropertyChanged("Point");
                }
            }
        }

        /// <summary>
        /// Type of the connection point to determine required cast operations
        /// </summary>
        public virtual ConnectionPointTypes Type
        {
            // Subclasses override this; the value is also written as the Type attribute that
            // GetFromEDML switches on, so each subclass must return a value handled there.
            get { return ConnectionPointTypes.NotSpecified; }
        }

        /// <summary>
        /// Generates and returns the property member to use in a code generation operation
        /// </summary>
        public virtual CodeMemberProperty GeneratePropertyMember()
        {
            // The base produces no code members; code generators must allow for null results.
            return null;
        }

        /// <summary>
        /// Generates and returns the field member to use in a code generation operation
        /// </summary>
        public virtual CodeMemberField GenerateFieldMemeber()
        {
            return null;
        }

        /// <summary>
        /// Type of EDML element of the current object instance lazy typeof operator
        /// </summary>
        public override EDMLElementTypes EDMLElementType
        {
            get
            {
                return EDMLElementTypes.ConnectionPoint;
            }
        }

        /// <summary>
        /// Copies data from the SourceObject to the current object
        /// </summary>
        /// <param name="SourceObject">Object to copy from</param>
        public override void Copy(object SourceObject)
        {
            base.Copy(SourceObject);

            AConnectionPoint oSource = (AConnectionPoint)SourceObject;

            this.sID = oSource.sID;
            // A shallow copy shares the same point instance with the source.
            this.oPoint = oSource.oPoint;
        }

        /// <summary>
        /// Deep copies data from the SourceObject to the current object
        /// </summary>
        /// <param name="SourceObject">Object to copy from</param>
        public override void DeepCopy(object SourceObject)
        {
            base.DeepCopy(SourceObject);

            AConnectionPoint oSource = (AConnectionPoint)SourceObject;

            this.sID = oSource.sID;
            // A null source point is kept as null, since Point can be set to null.
            this.oPoint = (oSource.oPoint != null) ? (TwoDimensionalPoint)oSource.oPoint.DeepClone() : null;
        }

        /// <summary>
        /// Loads data from the SourceData
        /// </summary>
        /// <param name="SourceNode">Node to load from</param>
        /// <example>
        /// <code>
        ///   &lt;ConnectionPoint Type="ConnectionPointType"&gt;
        ///     &lt;Point&gt;
        ///       &lt;!-- Refer to TwoDimensionalPoint EDML Document -- &gt;
        ///     &lt;/Point&gt;
        ///     &lt;!-- Child node specific to ConnectionPoint Type -- &gt;
        ///   &lt;/ConnectionPoint&gt;
        /// </code>
        /// </example>
        public override void LoadFromEDML(System.Xml.XmlElement SourceNode)
        {
            if ((SourceNode.ParentNode != null) && (SourceNode.ParentNode.NodeType == XmlNodeType.Element))
                base.LoadFromEDML((XmlElement)SourceNode.ParentNode);

            // Called with the ConnectionPoint node itself, reached through the parent of the typed
            // child node.
            if (SourceNode.Name == EDMLRootNodeName)
            {
                foreach (XmlAttribute oAttribute in SourceNode.Attributes)
                {
                    switch (oAttribute.Name)
                    {
                        case "ID":
                            this.ID = oAttribute.Value;
                            break;
                    }
                }

                foreach (XmlNode oNode in SourceNode.ChildNodes)
                {
                    switch (oNode.Name)
                    {
                        case "Point":
                            // A Point element whose first child is not an element fails the cast.
                            this.Point = TwoDimensionalPoint.GetFromEDML((XmlElement)oNode.FirstChild);
                            break;
                    }
                }
            }
        }

        /// <summary>
        /// Generates and returns an XML data element node for the export/serialization process
        /// </summary>
        /// <param name="ParentDocument">Parent EDML schema compliant document used to create underlying XML Nodes</param>
        /// <param name="ParentNode">Parent XML which will the returne element will be inserted into as a child</param>
        /// <example>
        /// <code>
        ///   &lt;ConnectionPoint Type="ConnectionPointType"&gt;
        ///     &lt;Point&gt;
        ///       &lt;!-- Refer to TwoDimensionalPoint EDML Document -- &gt;
        ///     &lt;/Point&gt;
        ///     &lt;!-- Child node specific to ConnectionPoint Type -- &gt;
        ///   &lt;/ConnectionPoint&gt;
        /// </code>
        /// </example>
        public override XmlElement GenerateEDML(XmlDocument ParentDocument, XmlNode ParentNode)
        {
            XmlElement oElement = ParentDocument.CreateElement(EDMLRootNodeName);
            oElement.SetAttribute("ID", this.ID);
            // The Type name written here is what GetFromEDML parses on load to pick the subclass.
            oElement.SetAttribute("Type", this.Type.ToString());

            if (this.Point != null)
            {
                oElement.AppendChild(ParentDocument.CreateElement("Point"));
                oElement.LastChild.AppendChild(this.Point.GenerateEDML(ParentDocument, oElement.LastChild));
            }

            return oElement;
        }

        /// <summary>
        /// Whether the current Element is valid and can be exported to an EDML document, or if it contains invalid/still-to-be-set properties
        /// </summary>
        public override bool IsElementValid(ref string ValidationErrorMessage)
        {
            // Messages are appended to ValidationErrorMessage, each starting with a line break, so
            // several failures collect into one text.
            bool bValid = true;

            // If the base check fails, no checks specific to the connection point run.
            if (base.IsElementValid(ref ValidationErrorMessage))
            {
                //The connection point ID cannot contain any spaces
                if (this.ID.Contains(" "))
                {
                    ValidationErrorMessage += "\r\nThe Connection Point ID cannot contain spaces";
                    bValid = false;
                }

                //If the point is invalid
                if (this.Point != null)
                    if (!this.Point.IsElementValid(ref ValidationErrorMessage))
                        bValid = false;
            }
            else
                bValid = false;

            return bValid;
        }
    }

    /// <summary>
    /// Provides a Complex ConnectionPoint containing child type and ID specific details.
    /// </summary>
    public class AnchorConnectionPoint : AConnectionPoint
    {
        /// <summary>
        /// Public constructor of anchor connection point
        /// </summary>
        public AnchorConnectionPoint()
        {
        }

        /// <summary>
        /// EDML XML root node name for import/export
        /// </summary>
        public const string EDMLRootNodeName = "AnchorConnectionPoint";

        /// <summary>
        /// Model type of the anchor point
        /// </summary>
        private string sModelType = "";
        /// <summary>
        /// ID of the connection point on the model
        /// </summary>
        private string sConnectionPointID = "";

        /// <summary>
        /// Initialization constructor of generic anchor point object
        /// </summary>
        /// <param name="NewID">Name of the new connection point</param>
        /// <param name="NewPoint">Point of the new connection point</param>
        /// <param name="NewModelType">Model type of the anchor point</param>
        /// <param name="NewConnectionPointID">ID of the connection point on the model</param>
        public AnchorConnectionPoint(string NewID, TwoDimensionalPoint NewPoint, string NewModelType, string NewConnectionPointID) : base(NewID, NewPoint)
        {
            sModelType = NewModelType;
            sConnectionPointID = NewConnectionPointID;
        }

        /// <summary>
        /// Model type of the anchor point
        /// </summary>
        public string ModelType
        {
            get { return sModelType; }
            set
            {
                // Unlike the other setters, this one notifies even when the value is unchanged.
                sModelType = value;

                OnPropertyChanged("ModelType");
            }
        }

        /// <summary>
        /// ID of the connection point on the model
        /// </summary>
        public string ConnectionPointID
        {
            get { return sConnectionPointID; }
            set
            {
                sConnectionPointID = value;

                OnPropertyChanged("ConnectionPointID");
            }
        }

        /// <summary>
        /// Type of the connection point to determine required cast operations
        /// </summary>
        public override ConnectionPointTypes Type
        {
            get { return ConnectionPointTypes.AnchorConnectionPoint; }
        }

        /// <summary>
        /// Clones the current object
        /// </summary>
        /// <returns>Cloned copy</returns>
        public override object Clone()
        {
            AnchorConnectionPoint oClone = new AnchorConnectionPoint();
            oClone.Copy(this);

            return oClone;
        }

        /// <summary>
        /// Deep clones the current object
        /// </summary>
        /// <returns>Deep cloned copy</returns>
        public override object DeepClone()
        {
            AnchorConnectionPoint oDeepClone = new AnchorConnectionPoint();
            oDeepClone.DeepCopy(this);

            return oDeepClone;
        }

        /// <summary>
        /// Copies data from the SourceObject to the current object
        /// </summary>
        /// <param name="SourceObject">Object to copy from</param>
        public override void Copy(object SourceObject)
        {
            base.Copy(SourceObject);

            AnchorConnectionPoint oSource = (AnchorConnectionPoint)SourceObject;

            // Both members are strings, so the shallow and deep copies behave the same.
            this.sModelType = oSource.sModelType;
            this.sConnectionPointID = oSource.sConnectionPointID;
        }

        /// <summary>
        /// Deep copies data from the SourceObject to the current object
        /// </summary>
        /// <param name="SourceObject">Object to copy from</param>
        public override void DeepCopy(object SourceObject)
        {
            base.DeepCopy(SourceObject);

            AnchorConnectionPoint oSource = (AnchorConnectionPoint)SourceObject;

            this.sModelType = oSource.sModelType;
            this.sConnectionPointID = oSource.sConnectionPointID;
        }

        /// <summary>
        /// Loads data from the SourceData
        /// </summary>
        /// <param name="SourceNode">Node to load from</param>
        /// <example>
        /// <code>
        ///   &lt;AnchorConnectionPoint
        ///     ModelType="string"
        ///     ConnectionPointID="string"&gt;   
        ///   &lt;/AnchorConnectionPoint&gt;
        /// </code>
        /// </example>
        public override void LoadFromEDML(System.Xml.XmlElement SourceNode)
        {
            // Reads ID and Point from the enclosing ConnectionPoint element before the anchor
            // attributes.
            if ((SourceNode.ParentNode != null) && (SourceNode.ParentNode.NodeType == XmlNodeType.Element))
                base.LoadFromEDML((XmlElement)SourceNode.ParentNode);

            if (SourceNode.Name == EDMLRootNodeName)
            {
                foreach (XmlAttribute oAttribute in SourceNode.Attributes)
                {
                    switch (oAttribute.Name)
                    {
                        case "ModelType":
                            this.ModelType = oAttribute.Value;
                            break;

                        case "ConnectionPointID":
                            this.ConnectionPointID = oAttribute.Value;
                            break;
                    }
                }
            }
        }

        /// <summary>
        /// Generates and returns an XML data element node for the export/serialization process
        /// </summary>
        /// <param name="ParentDocument">Parent EDML schema compliant document used to create underlying XML Nodes</param>
        /// <param name="ParentNode">Parent XML which will the returne element will be inserted into as a child</param>
        /// <example>
        /// <code>
        ///   &lt;AnchorConnectionPoint
        ///     ModelType="string"
        ///     ConnectionPointID="string"&gt;   
        ///   &lt;/AnchorConnectionPoint&gt;
        /// </code>
        /// </example>
        public override XmlElement GenerateEDML(XmlDocument ParentDocument, XmlNode ParentNode)
        {
            //Create the underlying base element
            XmlElement oRootElement = base.GenerateEDML(ParentDocument, ParentNode);
            
            //Create the required tag
            XmlElement oElement = ParentDocument.CreateElement(EDMLRootNodeName);
            // The anchor tag is created separately and then placed inside the base ConnectionPoint
            // element.
            oElement.SetAttribute("ModelType", this.ModelType);
            oElement.SetAttribute("ConnectionPointID", this.ConnectionPointID);

            //Insert the required tag before the Point to indent it
            oRootElement.InsertBefore(oElement, oRootElement.FirstChild);

            return oRootElement;
        }

        /// <summary>
        /// Generates and returns the property member to use in a code generation operation
        /// </summary>
        public override CodeMemberProperty GeneratePropertyMember()
        {
            // The property and its backing field must use the same naming rule: the field is "o"
            // plus the ID, as in GenerateFieldMemeber.
            CodeMemberProperty oProperty = new CodeMemberProperty();
            
            //Set the property name to be the same as its ID
            oProperty.Name = this.ID;

            //Set the accessor criterea
            oProperty.Attributes = MemberAttributes.Public | MemberAttributes.Final;

            //Set up the type if required
            if (ModelType.Length > 0)
                oProperty.Type = new CodeTypeReference(this.ModelType);
            else
                oProperty.Type = new CodeTypeReference("AEDMLElement");

            //Set up the _get block
            oProperty.HasGet = true;
            // Refers to the backing field by name through an argument reference; for ID "Wheel"
            // the getter returns "oWheel".
            oProperty.GetStatements.Add(new CodeMethodReturnStatement(new CodeArgumentReferenceExpression("o" + this.ID)));

            //Set up the _set block
            oProperty.HasSet = true;
            oProperty.SetStatements.Add(new CodeAssignStatement(new CodeArgumentReferenceExpression("o" + this.ID), new CodePropertySetValueReferenceExpression()));

            return oProperty;
        }

        /// <summary>
        /// Generates and returns the field member to use in a code generation operation
        /// </summary>
        public override CodeMemberField GenerateFieldMemeber()
        {
            // The field name has to match the name produced by GeneratePropertyMember, for example
            // "oWheel" for ID "Wheel".
            CodeMemberField oField = new CodeMemberField();

            //Set the field name to be the same as its ID
            oField.Name = "o" + this.ID;

            //Set the accessor criterea
            oField.Attributes = MemberAttributes.Private;

            //Set up the type if required
            if (ModelType.Length > 0)
                oField.Type = new CodeTypeReference(this.ModelType);
            else
                oField.Type = new CodeTypeReference("AEDMLElement");

            return oField;
        }
    }

    /// <summary>
    /// Provides a primitive ConnectionPoint containing a single ID and 2-dimensional Point with no other child type or ID specific details.
    /// </summary>
    public class GenericConnectionPoint : AConnectionPoint
    {
        /// <summary>
        /// Public constructor of generic connection point
        /// </summary>        
        public GenericConnectionPoint()
        {
        }

        /// <summary>
        /// EDML XML root node name for import/export
        /// </summary>
        public const string EDMLRootNodeName = "GenericConnectionPoint";

        /// <summary>
        /// Initialization constructor of generic connection point object
        /// </summary>
        public GenericConnectionPoint(string NewID, TwoDimensionalPoint NewPoint) : base(NewID, NewPoint)
        {
        }

        /// <summary>
        /// Type of the connection point to determine required cast operations
        /// </summary>
        public override ConnectionPointTypes Type
        {
            get { return ConnectionPointTypes.GenericConnectionPoint; }
        }

        /// <summary>
        /// Clones the current object
        /// </summary>
        /// <returns>Cloned copy</returns>
        public override object Clone()
        {
            GenericConnectionPoint oClone = new GenericConnectionPoint();
            oClone.Copy(this);

            return oClone;
        }

        /// <summary>
        /// Deep clones the current object
        /// </summary>
        /// <returns>Deep cloned copy</returns>
        public override object DeepClone()
        {
            GenericConnectionPoint oDeepClone = new GenericConnectionPoint();
            oDeepClone.DeepCopy(this);

            return oDeepClone;
        }

        /// <summary>
        /// Loads data from the SourceData
        /// </summary>
        /// <param name="SourceNode">Node to load from</param>
        /// <example>
        /// <code>
        ///   &lt;GenericConnectionPoint&gt;
        ///   &lt;/GenericConnectionPoint&gt;
        /// </code>
        /// </example>
        public override void LoadFromEDML(System.Xml.XmlElement SourceNode)
        {
            if ((SourceNode.ParentNode != null) && (SourceNode.ParentNode.NodeType == XmlNodeType.Element))
                base.LoadFromEDML((XmlElement)SourceNode.ParentNode);

            // A generic point has no data of its own beyond the ID and Point loaded by the base.
            if (SourceNode.Name == EDMLRootNodeName)
            {
            }
        }

        /// <summary>
        /// Generates and returns an XML data element node for the export/serialization process
        /// </summary>
        /// <param name="ParentDocument">Parent EDML schema compliant document used to create underlying XML Nodes</param>
        /// <param name="ParentNode">Parent XML which will the returne element will be inserted into as a child</param>
        /// <example>
        /// <code>
        ///   &lt;GenericConnectionPoint&gt;
        ///   &lt;/GenericConnectionPoint&gt;
        /// </code>
        /// </example>
        public override XmlElement GenerateEDML(XmlDocument ParentDocument, XmlNode ParentNode)
        {
            XmlElement oRootElement = base.GenerateEDML(ParentDocument, ParentNode);
            // Appended after the Point element, while an anchor inserts its tag first; the loader
            // only reads the first child of ConnectionPoint, so an output with a Point element
            // does not load back as this tag.
            oRootElement.AppendChild(ParentDocument.CreateElement(EDMLRootNodeName));

            return oRootElement;
        }

        /// <summary>
        /// Generates and returns the property member to use in a code generation operation
        /// </summary>
        public override CodeMemberProperty GeneratePropertyMember()
        {
            // Only a getter is generated, and it creates the point value in each call rather than
            // using a backing field; there is no field generator for this type.
            CodeMemberProperty oProperty = new CodeMemberProperty();

            //Set the property name to be the same as its ID
            oProperty.Name = this.ID;

            //Set the accessor criterea
            oProperty.Attributes = MemberAttributes.Public | MemberAttributes.Final;

            //Set up the type to be a PointF
            oProperty.Type = new CodeTypeReference(typeof(PointF));

            //Set up the _get block
            oProperty.HasGet = true;
            oProperty.GetStatements.Add(
                new CodeMethodReturnStatement(
                    this.Point.GeneratePointCreationExpression()
                )
            );

            return oProperty;
        }
    }
}
