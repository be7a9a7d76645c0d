using System;
using System.Xml;

namespace ZALDETIA.EDMLCore.Elements.Model
{
    /// <summary>
    /// Empty implementation simple model class for simple model definitions used in places where the simplicity of simple models suffice.
    /// </summary>
    public class SimpleModel : AModel
    {
        /// <summary>
        /// Temporary EDML XML root node name for import/export
        /// </summary>
        public const string EDMLRootNodeName = "SimpleModel";

        /// <summary>
        /// Public constructor of simple model
        /// </summary>
        public SimpleModel()
        {
        }
        /// <summary>
        /// Model type object type
        /// </summary>
        public override ModelTypes Type
        {
            get
            {
                // Fixed type so callers can choose casts without type checks.
                return ModelTypes.SimpleModel;
            }
        }

        /// <summary>
        /// Clones the current object
        /// </summary>
        /// <returns>Cloned copy</returns>
        public override object Clone()
        {
            SimpleModel newModel = new SimpleModel();
            newModel.Copy(this);

            return newModel;
        }

        /// <summary>
        /// Deep clones the current object
        /// </summary>
        /// <returns>Deep cloned copy</returns>
        public override object DeepClone()
        {
            SimpleModel newModel = new SimpleModel();
            newModel.DeepCopy(this);

            return newModel;
        }

        /// <summary>
        /// Loads data from the SourceData
        /// </summary>
        /// <param name="SourceNode">Node to load from</param>
        /// <example>
        /// <code>
        ///   &lt;SimpleModel&gt;
        ///   &lt;/SimpleModel&gt;
        /// </code>
        /// </example>
        public override void LoadFromEDML(System.Xml.XmlElement SourceNode)
        {
            // As with the other elements, the base data is loaded from the enclosing wrapper
            // element.
            if ((SourceNode.ParentNode != null) && (SourceNode.ParentNode.NodeType == XmlNodeType.Element))
                base.LoadFromEDML((XmlElement)SourceNode.ParentNode);

            // A simple model has no attributes or children of its own beyond the base data.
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
        ///   &lt;SimpleModel&gt;
        ///   &lt;/SimpleModel&gt;
        /// </code>
        /// </example>
        public override XmlElement GenerateEDML(XmlDocument ParentDocument, XmlNode ParentNode)
        {
            // The base builds the outer element and the SimpleModel tag is nested inside it, so
            // the returned node is the base element, not the SimpleModel tag.
            XmlElement oRootElement = base.GenerateEDML(ParentDocument, ParentNode);
            XmlElement oElement = ParentDocument.CreateElement(EDMLRootNodeName);
            oRootElement.AppendChild(oElement);

            return oRootElement;
        }
    }

    /// <summary>
    /// Container for lightweight access to models matching the model-backend system
    /// </summary>
    public class ModelOverview : AEDMLElement
    {
        /// <summary>
        /// Public constructor for model overview
        /// </summary>
        public ModelOverview()
        {
        }

        /// <summary>
        /// ID of the model in the backend library
        /// </summary>
        private int iID = -1;
        /// <summary>
        /// Name of the model in the backend library
        /// </summary>
        private string sName = String.Empty;

        /// <summary>
        /// ID of the model in the backend library
        /// </summary>
        public int ID
        {
            // The value -1 is kept as the initial value for a model not yet assigned a backend ID.
            get { return iID; }
            set
            {
                if (iID != value)
                {
                    iID = value;

                    OnPropertyChanged("ID");
                }
            }
        }

        /// <summary>
        /// Name of the model in the backend library
        /// </summary>
        public string Name
        {
            get { return sName; }
            set
            {
                if (sName != value)
                {
                    sName = value;

                    OnPropertyChanged("Name");
                }
            }
        }
    }
}
