using System;
using System.CodeDom;
using System.Xml;

namespace ZALDETIA.EDMLCore.Elements.ConnectionPoint
{
    /// <summary>
    /// An unspecified connection point
    /// </summary>
    public class GenericConnectionPoint : AConnectionPoint
    {
        #region Constants 

        /// <summary>
        /// The Root Node Name for this Object
        /// </summary>
        public new const string EDMLRootNodeName = @"GenericConnectionPoint";

        #endregion

        #region Constructors and Finalizers

        /// <summary>
        /// Default Ctor
        /// </summary>
        public GenericConnectionPoint()
        {
        }
		
        /// <summary>
        /// Valued Ctor.
        /// </summary>
        /// <param name="NewID">The ID of this ConnectionPoint.</param>
        /// <param name="NewPoint">The Point of this ConnectionPoint.</param>
        public GenericConnectionPoint(string NewID, Point.TwoDimensionalPoint NewPoint) : base(NewID, NewPoint)
        {
        }

        #endregion

        #region Properties

        /// <summary>
        /// The Type of ConnectionPoint this is.
        /// </summary>
        /// <returns></returns>
        public override ConnectionPointTypes Type
        {
            // This fixed tag tells this subclass apart from other connection point types.
            get { return ConnectionPointTypes.GenericConnectionPoint; }
        }

        #endregion
		
        #region Methods

        #region Cloning Methods

        /// <returns>A deep clone of this element</returns>
        public override object Clone()
        {
            GenericConnectionPoint newGenericConnectionPoint = new GenericConnectionPoint();
            newGenericConnectionPoint.Copy(this);
            return newGenericConnectionPoint;
        }

        /// <returns>A deep clone of this element</returns>
        public override object DeepClone()
        {
            GenericConnectionPoint newGenericConnectionPoint = new GenericConnectionPoint();
            newGenericConnectionPoint.DeepCopy(this);
            return newGenericConnectionPoint;
        }

        #endregion

        #region XML serialization Methods (Save/Load)

        /// <summary>
        /// Loads this GenericConnectionPoint instance from an EDML file
        /// </summary>
        /// <param name="SourceNode">The XML Node representing the
        /// GenericConnectionPoint from the EDML
        /// file will be loaded</param>
        public override void LoadFromEDML(XmlElement SourceNode)
        {

            // Base data is read from the parent because GenerateEDML nests this type's marker
            // element inside the element the base class produces, so the loader is handed the
            // inner marker node.
            if (SourceNode.ParentNode != null && 
                SourceNode.ParentNode.NodeType == XmlNodeType.Element)
            {
                base.LoadFromEDML((XmlElement)SourceNode.ParentNode);
            }

            if (SourceNode.Name != GenericConnectionPoint.EDMLRootNodeName)
            {
                return;
            }
        }

        /// <summary>
        /// Generates EDML for this GenericConnectionPoint instance
        /// </summary>
        /// <param name="ParentDocument">The XmlDocument Node that will
        /// be used to create new XmlElements (CreateElement() method will needed)</param>
        /// <param name="ParentNode">The Node to which the GenericConnectionPoint's
        /// elements will be attached in the EDML file</param>
        /// <returns>The XmlElement representing the
        /// GenericConnectionPoint generated EDML</returns>
        /// <remarks>First, the parentNode is checked to see if it is null.
        /// If it is, then the parentDocument's DocumentElement (the root XML node)
        /// is set as the new parentNode.  Next, all elements created from this
        /// method call will be attached to the parentNode that was passed in
        /// or "left over" from the parentDocument's DocumentElement</remarks>
        public override XmlElement GenerateEDML(XmlDocument ParentDocument, XmlNode ParentNode)
        {
            // The base element is returned, not the marker, so callers always get the outer node
            // that holds the shared connection point data.
            XmlElement returnXmlElement = base.GenerateEDML(ParentDocument, ParentNode);

            // Create the Root Element
            XmlElement mElement = ParentDocument.CreateElement(GenericConnectionPoint.EDMLRootNodeName);
            // The marker goes under the base element rather than replacing it, which is the
            // nesting LoadFromEDML relies on when it climbs to the parent.
            returnXmlElement.AppendChild(mElement);
            return returnXmlElement;
        }

        #endregion

        #region Misc Methods

        /// <summary>
        /// Generates PK1 code for this ID
        /// </summary>
        /// <returns>Code which will reference the Unique ID</returns>
        public override CodeMemberProperty GeneratePropertyMember()
        {
            CodeMemberProperty mProperty = new CodeMemberProperty();
            // ID becomes the property name, so it must be a valid identifier and unique among the
            // generated members, or the emitted code will not compile.
            mProperty.Name = ID;
            mProperty.Attributes = MemberAttributes.Public | MemberAttributes.Final;
            mProperty.Type = new CodeTypeReference(typeof(System.Drawing.PointF));
            // Only a getter is defined, so the generated property is read-only.
            mProperty.HasGet = true;
            // The returned expression builds the point from Point as it is now; later changes to
            // Point do not alter code already generated.
            mProperty.GetStatements.Add(new CodeMethodReturnStatement(Point.GeneratePointCreationExpression()));
            return mProperty;
        }

        #endregion

        #endregion
    }
}
