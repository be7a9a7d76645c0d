using System;
using System.Xml;

using ZALDETIA.EDMLCore.Elements.ConnectionPoint;

namespace ZALDETIA.EDMLCore.Elements.Model
{
    /// <summary>
    /// Details of how two models in a complex model should join
    /// </summary>
    public class ModelToModelDetail : AEDMLElement
    {
        /// <summary>
        /// Public constructor for the element
        /// </summary>
        public ModelToModelDetail()
        {
        }

        /// <summary>
        /// EDML XML root node name for import/export
        /// </summary>
        public const string EDMLRootNodeName = "ModelToModelConnection";

        /// <summary>
        /// First model the connection point involves details of
        /// </summary>
        private ComplexModelChildModelDetail oModelA;

        /// <summary>
        /// Second model the connection point involves details of
        /// </summary>
        private ComplexModelChildModelDetail oModelB;

        /// <summary>
        /// Anchor connection point containing details of the connection on the first model in the complex element
        /// </summary>
        private AConnectionPoint oModelAConnectionPoint;

        /// <summary>
        /// Anchor connection point containing details of the connection on the second model in the complex element
        /// </summary>
        private AConnectionPoint oModelBConnectionPoint;

        /// <summary>
        /// Raised when the value of the ModelA property has changed
        /// </summary>
        public event EventHandler ModelAChanged;

        /// <summary>
        /// Raised when the value of the ModelB property has changed
        /// </summary>
        public event EventHandler ModelBChanged;

        /// <summary>
        /// Raised when the value of the ModelAConnectionPoint property has changed
        /// </summary>
        public event EventHandler ModelAConnectionPointChanged;

        /// <summary>
        /// Raised when the value of the ModelBConnectionPoint property has changed
        /// </summary>
        public event EventHandler ModelBConnectionPointChanged;

        /// <summary>
        /// First model the connection point involves details of
        /// </summary>
        public ComplexModelChildModelDetail ModelA
        {
            get
            {
                return this.oModelA;
            }

            set
            {
                // Comparison is by reference, so any different instance raises ModelAChanged
                // followed by the property notification.
                if (this.oModelA != value)
                {
                    this.oModelA = value;

                    OnModelAChanged();
                    OnPropertyChanged("ModelA");
                }
            }
        }

        /// <summary>
        /// Second model the connection point involves details of
        /// </summary>
        public ComplexModelChildModelDetail ModelB
        {
            get
            {
                return this.oModelB;
            }

            set
            {
                if (this.oModelB != value)
                {
                    this.oModelB = value;

                    OnModelBChanged();
                    OnPropertyChanged("ModelB");
                }
            }
        }

        /// <summary>
        /// Anchor connection point containing details of the connection on the first model in the complex element
        /// </summary>
        public AConnectionPoint ModelAConnectionPoint
        {
            get
            {
                return this.oModelAConnectionPoint;
            }

            set
            {
                if (this.oModelAConnectionPoint != value)
                {
                    this.oModelAConnectionPoint = value;

                    OnModelAConnectionPointChanged();
                    OnPropertyChanged("ModelAConnectionPoint");
                }
            }
        }

        /// <summary>
        /// Anchor connection point containing details of the connection on the second model in the complex element
        /// </summary>
        public AConnectionPoint ModelBConnectionPoint
        {
            get
            {
                return this.oModelBConnectionPoint;
            }

            set
            {
                if (this.oModelBConnectionPoint != value)
                {
                    this.oModelBConnectionPoint = value;

                    OnModelBConnectionPointChanged();
                    OnPropertyChanged("ModelBConnectionPoint");
                }
            }
        }

        /// <summary>
        /// Called when the value of the <see cref="ModelA"/> property has changed 
        /// </summary>
        protected virtual void OnModelAChanged()
        {
            if (this.ModelAChanged != null)
                this.ModelAChanged(this, new EventArgs());
        }

        /// <summary>
        /// Called when the value of the <see cref="ModelB"/> property has changed 
        /// </summary>
        protected virtual void OnModelBChanged()
        {
            if (this.ModelBChanged != null)
                this.ModelBChanged(this, new EventArgs());
        }

        /// <summary>
        /// Called when the value of the <see cref="ModelAConnectionPoint"/> property has changed 
        /// </summary>
        protected virtual void OnModelAConnectionPointChanged()
        {
            if (this.ModelAConnectionPointChanged != null)
                this.ModelAConnectionPointChanged(this, new EventArgs());
        }

        /// <summary>
        /// Called when the value of the <see cref="ModelBConnectionPoint"/> property has changed 
        /// </summary>
        protected virtual void OnModelBConnectionPointChanged()
        {
            if (this.ModelBConnectionPointChanged != null)
                this.ModelBConnectionPointChanged(this, new EventArgs());
        }


        /// <summary>
        /// Clones the current element
        /// </summary>
        /// <returns>Cloned element</returns>
        public override object Clone()
        {
            ModelToModelDetail oClone = new ModelToModelDetail();
            oClone.Copy(this);

            return oClone;
        }

        /// <summary>
        /// Deep clones the current element
        /// </summary>
        /// <returns>Deep clone of element</returns>
        public override object DeepClone()
        {
            ModelToModelDetail oDeepClone = new ModelToModelDetail();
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

            ModelToModelDetail oSource = (ModelToModelDetail)SourceObject;

            // A shallow copy shares both child details and both connection points with the source,
            // so edits through either object affect the other.
            this.oModelA = oSource.oModelA;
            this.oModelB = oSource.oModelB;
            this.oModelAConnectionPoint = oSource.oModelAConnectionPoint;
            this.oModelBConnectionPoint = oSource.oModelBConnectionPoint;
        }

        /// <summary>
        /// Deep copies data from the SourceObject to the current object
        /// </summary>
        /// <param name="SourceObject">Object to copy from</param>
        public override void DeepCopy(object SourceObject)
        {
            base.DeepCopy(SourceObject);

            ModelToModelDetail oSource = (ModelToModelDetail)SourceObject;

            // Null members in the source leave this object's existing values in place instead of
            // clearing them.
            if (oSource.oModelA != null)
                oModelA = (ComplexModelChildModelDetail)oSource.oModelA.DeepClone();

            if (oSource.oModelB != null)
                oModelB = (ComplexModelChildModelDetail)oSource.oModelB.DeepClone();

            if (oSource.oModelAConnectionPoint != null)
                oModelAConnectionPoint = (AConnectionPoint)oSource.oModelAConnectionPoint.DeepClone();

            if (oSource.oModelBConnectionPoint != null)
                oModelBConnectionPoint = (AConnectionPoint)oSource.oModelBConnectionPoint.DeepClone();
        }

        /// <summary>
        /// Loads data from the SourceData
        /// </summary>
        /// <param name="SourceNode">Node to load from</param>
        /// <example>
        /// <code>
        ///   &lt;ModelToModelConnection&gt;
        ///     &lt;ModelA&gt;
        ///       &lt;!-- Refer to ComplexModelChildModelDetail EDML document --&gt;
        ///     &lt;/ModelA&gt;
        ///     &lt;ModelB&gt;
        ///       &lt;!-- Refer to ComplexModelChildModelDetail EDML document --&gt;
        ///     &lt;/ModelB&gt;
        ///     &lt;ModelAConnectionPoint&gt;
        ///       &lt;!-- Refer to AnchorConnectionPoint EDML document --&gt;
        ///     &lt;/ModelAConnectionPoint&gt;
        ///     &lt;ModelBConnectionPoint&gt;
        ///       &lt;!-- Refer to AnchorConnectionPoint EDML document --&gt;
        ///     &lt;/ModelBConnectionPoint&gt;
        ///   &lt;/ModelToModelConnection&gt;
        /// </code>
        /// </example>
        public override void LoadFromEDML(System.Xml.XmlElement SourceNode)
        {
            // Base data is read from the enclosing element, matching how the parent wraps this
            // element when exporting.
            if ((SourceNode.ParentNode != null) && (SourceNode.ParentNode.NodeType == XmlNodeType.Element))
                base.LoadFromEDML((XmlElement)SourceNode.ParentNode);

            //If the node is the root node for this element type
            if (SourceNode.Name == EDMLRootNodeName)
            {
                // Child nodes are cast to XmlElement, so any comment or whitespace node inside
                // would fail the cast during enumeration.
                foreach (XmlElement oNode in SourceNode.ChildNodes)
                {
                    switch (oNode.Name)
                    {
                        case "ModelA":
                            {
                                ComplexModelChildModelDetail oModelA = new ComplexModelChildModelDetail();
                                // The detail is the first child of the ModelA wrapper; a wrapper
                                // whose first child is not an element fails the cast.
                                oModelA.LoadFromEDML((XmlElement)oNode.FirstChild);

                                // A newly constructed object is never null, so this always
                                // assigns, even when the wrapped node had a different name and
                                // nothing was loaded.
                                if (oModelA != null)
                                    this.ModelA = oModelA;
                            }
                            break;

                        case "ModelB":
                            {
                                ComplexModelChildModelDetail oModelB = new ComplexModelChildModelDetail();
                                oModelB.LoadFromEDML((XmlElement)oNode.FirstChild);

                                if (oModelB != null)
                                    this.ModelB = oModelB;
                            }
                            break;

                        case "ModelAConnectionPoint":
                            // The factory returns null for an unknown or missing type, so the
                            // connection point can become null here.
                            this.ModelAConnectionPoint = AConnectionPoint.GetFromEDML((XmlElement)oNode.FirstChild);
                            break;

                        case "ModelBConnectionPoint":
                            this.ModelBConnectionPoint = AConnectionPoint.GetFromEDML((XmlElement)oNode.FirstChild);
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
        ///   &lt;ModelToModelConnection&gt;
        ///     &lt;ModelA&gt;
        ///       &lt;!-- Refer to ComplexModelChildModelDetail EDML document --&gt;
        ///     &lt;/ModelA&gt;
        ///     &lt;ModelB&gt;
        ///       &lt;!-- Refer to ComplexModelChildModelDetail EDML document --&gt;
        ///     &lt;/ModelB&gt;
        ///     &lt;ModelAConnectionPoint&gt;
        ///       &lt;!-- Refer to AnchorConnectionPoint EDML document --&gt;
        ///     &lt;/ModelAConnectionPoint&gt;
        ///     &lt;ModelBConnectionPoint&gt;
        ///       &lt;!-- Refer to AnchorConnectionPoint EDML document --&gt;
        ///     &lt;/ModelBConnectionPoint&gt;
        ///   &lt;/ModelToModelConnection&gt;
        /// </code>
        /// </example>
        public override XmlElement GenerateEDML(XmlDocument ParentDocument, XmlNode ParentNode)
        {
            XmlElement oElement = ParentDocument.CreateElement(EDMLRootNodeName);

            // Null members are omitted from the output and stay null after reloading.
            if (ModelA != null)
            {
                oElement.AppendChild(ParentDocument.CreateElement("ModelA"));
                oElement.LastChild.AppendChild(ModelA.GenerateEDML(ParentDocument, oElement.LastChild));
            }

            if (ModelB != null)
            {
                oElement.AppendChild(ParentDocument.CreateElement("ModelB"));
                oElement.LastChild.AppendChild(ModelB.GenerateEDML(ParentDocument, oElement.LastChild));
            }

            if (ModelAConnectionPoint != null)
            {
                oElement.AppendChild(ParentDocument.CreateElement("ModelAConnectionPoint"));
                oElement.LastChild.AppendChild(ModelAConnectionPoint.GenerateEDML(ParentDocument, oElement.LastChild));
            }

            if (ModelBConnectionPoint != null)
            {
                oElement.AppendChild(ParentDocument.CreateElement("ModelBConnectionPoint"));
                oElement.LastChild.AppendChild(ModelBConnectionPoint.GenerateEDML(ParentDocument, oElement.LastChild));
            }

            return oElement;
        }
    }
}
