using System;
using System.CodeDom;
using System.Xml;

using ZALDETIA.EDMLCore.Elements;
using ZALDETIA.EDMLCore.Elements.Model;
using ZALDETIA.EDMLCore.Elements.Property;


namespace ZALDETIA.EDMLCore.Elements.Scene
{
    /// <summary>
    /// Provides a generic scene for building various models.
    /// </summary>
    public class GenericScene : AScene
    {
        /// <summary>
        /// Specifies the name of the root node of an EDML document to translate this class to.
        /// </summary>
        private const string EDMLRootNodeName = "GenericScene";

        #region Constructors
        /// <summary>
        /// Initializes a new scene.
        /// </summary>
        public GenericScene()
            : base()
        {

        }
        #endregion Constructors


        #region Required AEDMLElement Members
        /// <summary>
        /// Duplicates this object and returns a new instance of it.
        /// </summary>
        /// <returns>A shallow copy.</returns>
        public override object Clone()
        {
            // The shallow Copy moves the shared models' ParentScene to the new scene.
            GenericScene NewItem = new GenericScene();
            NewItem.Copy(this);
            return NewItem;
        }

        /// <summary>
        /// Duplicates this object and returns a new instance of it.
        /// </summary>
        /// <returns>A deep copy.</returns>
        public override object DeepClone()
        {
            GenericScene NewItem = new GenericScene();
            NewItem.DeepCopy(this);
            return NewItem;
        }

        /// <summary>
        /// Gets the type of scene this class represents.
        /// </summary>
        public override SceneTypes Type
        {
            get
            {
                return SceneTypes.GenericScene;
            }
        }

        /// <summary>
        /// Loads the object from an EDML XmlElement.
        /// </summary>
        /// <remarks>
        /// This function expects the EDML XmlElement to be of the root node type "GenericScene".
        /// </remarks>
        /// <param name="SourceNode">The XmlElement to load the values from.</param>
        public override void LoadFromEDML(XmlElement SourceNode)
        {
            //Load the base class
            if (SourceNode.ParentNode != null && SourceNode.ParentNode.NodeType == XmlNodeType.Element)
            {
                // This class has no attributes of its own. All data comes from the parent Scene
                // element, which is read through the base class.
                base.LoadFromEDML((XmlElement)SourceNode.ParentNode);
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
            // The GenericScene element is empty and marks the subclass. It is the first child that
            // AScene.GetFromEDML passes back to this class when loading.
            XmlElement NewNode = base.GenerateEDML(ParentDocument, ParentNode);

            XmlElement Me = ParentDocument.CreateElement(EDMLRootNodeName);

            NewNode.AppendChild(Me);
            return NewNode;
        }
        #endregion Required AEDMLElement Members
    }
}
