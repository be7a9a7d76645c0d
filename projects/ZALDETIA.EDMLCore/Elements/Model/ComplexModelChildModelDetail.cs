using System;
using System.Xml;

using ZALDETIA.EDMLCore.Elements.Value;
using ZALDETIA.EDMLCore.Elements.Scene;


namespace ZALDETIA.EDMLCore.Elements.Model
{
    /// <summary>
    /// Class for container object for child model within complex model
    /// </summary>
    public class ComplexModelChildModelDetail : AEDMLElement
    {
        /// <summary>
        /// Public constructor
        /// </summary>
        public ComplexModelChildModelDetail()
        {
        }

        /// <summary>
        /// EDML XML root node name for import/export
        /// </summary>
        public const string EDMLRootNodeName = "ComplexModelChildModelDetail";

        /// <summary>
        /// Scene the containing model is a part of where non-null
        /// </summary>
        private AScene oParentScene = null;

        /// <summary>
        /// Model defining the definition of the child model
        /// </summary>
        private AModel oModel = null;

        /// <summary>
        /// Rotational angle of the child model in its parent complex model
        /// </summary>
        private AValue oRotationalAngle = null;

        /// <summary>
        /// Mirror the model on the child XAxis
        /// </summary>
        private bool bMirror = false;

        /// <summary>
        /// Flip the model on the childs YAxis
        /// </summary>
        private bool bFlip = false;

        /// <summary>
        /// Raised when the value of the ParentScene property has changed
        /// </summary>
        public event EventHandler ParentSceneChanged;

        /// <summary>
        /// Raised when the value of the ModelID property has changed
        /// </summary>
        public event EventHandler ModelIDChanged;

        /// <summary>
        /// Raised when the value of the ChildID property has changed
        /// </summary>
        public event EventHandler ChildIDChanged;

        /// <summary>
        /// Raised when the value of the RotationalAngle property has changed
        /// </summary>
        public event EventHandler RotationalAngleChanged;

        /// <summary>
        /// Raised when the value of the VisibleState property has changed
        /// </summary>
        public event EventHandler VisibileStateChanged;

        /// <summary>
        /// Backend ID of the model instance in the backend library
        /// </summary>
        private int iModelBackendID = -1;
        /// <summary>
        /// Model ID of the model instance in its parent complex model
        /// </summary>
        private string sModelID = "";
        /// <summary>
        /// Child ID of the child modle in its parent complex model
        /// </summary>
        private string sChildID = "";
        /// <summary>
        /// Whether the child model is active/visible in its parent complex model
        /// </summary>
        private bool bVisible = true;

        /// <summary>
        /// Scene the containing model is a part of where non-null
        /// </summary>
        public AScene ParentScene
        {
            // Setting the same instance again is a no-op, so ParentSceneChanged and the model
            // lookup only run on a real change.
            get { return oParentScene; }
            set
            {
                if (oParentScene != value)
                {
                    oParentScene = value;

                    // This must run before the property notification so that listeners of
                    // PropertyChanged already see the model resolved from the new scene.
                    OnParentSceneChanged();
                    OnPropertyChanged("ParentScene");
                }
            }
        }

        /// <summary>
        /// Backend ID of the model instance in the backend library
        /// </summary>
        public int ModelBackendID
        {
            get { return iModelBackendID; }
            set
            {
                if (iModelBackendID != value)
                {
                    iModelBackendID = value;

                    OnPropertyChanged("ModelBackendID");
                }
            }
        }

        /// <summary>
        /// Model ID of the model instance in its parent complex model
        /// </summary>
        public string ModelID
        {
            // Defaults to an empty string rather than null, so comparisons in the model lookup and
            // in Matches do not need a null check.
            get { return sModelID; }
            set
            {
                if (sModelID != value)
                {
                    sModelID = value;

                    // Re-resolving the model here keeps Model in step with the ID whenever the ID
                    // is loaded or edited after the scene is set.
                    OnModelIDChanged();
                    OnPropertyChanged("ModelID");
                }
            }
        }

        /// <summary>
        /// Model defining the definition of the child model
        /// </summary>
        public AModel Model
        {
            get { return oModel; }
            set
            {
                // Model is not raised through its own changed event and does not trigger a lookup;
                // a direct assignment stands until ParentScene or ModelID changes again.
                if (oModel != value)
                {
                    oModel = value;
                    
                    OnPropertyChanged("Model");
                }
            }
        }

        /// <summary>
        /// Child ID of the child modle in its parent complex model
        /// </summary>
        public string ChildID
        {
            get { return sChildID; }
            set
            {
                if (sChildID != value)
                {
                    sChildID = value;

                    OnChildIDChanged();
                    OnPropertyChanged("ChildID");
                }
            }
        }

        /// <summary>
        /// Rotational angle of the child model in its parent complex model
        /// </summary>
        public AValue RotationalAngle
        {
            get { return oRotationalAngle; }
            set
            {
                // Comparison is by reference, so assigning an equal but distinct value still
                // raises both change notifications.
                if (oRotationalAngle != value)
                {
                    oRotationalAngle = value;
                    OnRotationalAngleChanged();
                    OnPropertyChanged("RotationalAngle");
                }
            }
        }
        
        /// <summary>
        /// Mirror the model on the child XAxis
        /// </summary>
        public bool Mirror
        {
            get { return bMirror; }
            set
            {
                if (bMirror != value)
                {
                    bMirror = value;

                    OnPropertyChanged("Mirror");
                }
            }
        }

        /// <summary>
        /// Flip the model on the childs YAxis
        /// </summary>
        public bool Flip
        {
            get { return bFlip; }
            set
            {
                if (bFlip != value)
                {
                    bFlip = value;

                    OnPropertyChanged("Flip");
                }
            }
        }

        /// <summary>
        /// Whether the child model is active/visible in its parent complex model
        /// </summary>
        public bool Visible
        {
            get { return bVisible; }
            set
            {
                if (bVisible != value)
                {
                    bVisible = value;

                    OnVisibleStateChanged();
                    OnPropertyChanged("Visible");
                }
            }
        }

        /// <summary>
        /// Resets the assigned model in <see cref="oModel"/> based on the models defined in the parent scene <see cref="oParentScene"/>
        /// </summary>
        private void ResetAssignedModel()
        {
            // With no scene the current model is left untouched rather than cleared, so a model
            // assigned directly survives a change of ModelID.
            if (ParentScene != null)
            {
                // The first scene model whose ID equals ModelID wins; later duplicates are
                // ignored, and if none matches the previous model is kept.
                foreach (AModel oLibModel in ParentScene.Models)
                {
                    if (oLibModel.ID == ModelID)
                    {
                        // Writes the field directly, so no "Model" property notification is raised
                        // for a model found by lookup.
                        oModel = oLibModel;
                        return;
                    }
                }
            }
        }

        /// <summary>
        /// Called when the value of the <see cref="ParentScene"/> property has changed 
        /// </summary>
        protected virtual void OnParentSceneChanged()
        {
            // Resolve first so that ParentSceneChanged handlers can rely on the Model property.
            ResetAssignedModel();

            if (ParentSceneChanged != null)
                ParentSceneChanged(this, new EventArgs());
        }

        /// <summary>
        /// Called when the value of the <see cref="ModelID"/> property has changed 
        /// </summary>
        protected virtual void OnModelIDChanged()
        {
            ResetAssignedModel();

            if (ModelIDChanged != null)
                ModelIDChanged(this, new EventArgs());
        }

        /// <summary>
        /// Called when the value of the <see cref="ChildID"/> property has changed 
        /// </summary>
        protected virtual void OnChildIDChanged()
        {
            if (ChildIDChanged != null)
                ChildIDChanged(this, new EventArgs());
        }

        /// <summary>
        /// Called when the value of the <see cref="RotationalAngle"/> property has changed 
        /// </summary>
        protected virtual void OnRotationalAngleChanged()
        {
            if (RotationalAngleChanged != null)
                RotationalAngleChanged(this, new EventArgs());
        }

        /// <summary>
        /// Called when the value of the <see cref="Visible"/> property has changed 
        /// </summary>
        protected virtual void OnVisibleStateChanged()
        {
            if (VisibileStateChanged != null)
                VisibileStateChanged(this, new EventArgs());
        }

        /// <summary>
        /// Clones the current element
        /// </summary>
        /// <returns>Cloned element</returns>
        public override object Clone()
        {
            // Copy is shallow, so the clone shares the scene, model and rotational angle instances
            // with this detail.
            ComplexModelChildModelDetail oClone = new ComplexModelChildModelDetail();
            oClone.Copy(this);

            return oClone;
        }

        /// <summary>
        /// Deep clones the current element
        /// </summary>
        /// <returns>Deep clone of element</returns>
        public override object DeepClone()
        {
            ComplexModelChildModelDetail oDeepClone = new ComplexModelChildModelDetail();
            oDeepClone.DeepCopy(this);

            return oDeepClone;
        }

        /// <summary>
        /// Copies data from the SourceObject to the current object
        /// </summary>
        /// <param name="SourceObject">Object to copy from</param>
        public override void Copy(object SourceObject)
        {
            // Fields are written directly here, bypassing the setters, so copying raises no change
            // events and performs no model lookup.
            base.Copy(SourceObject);

            ComplexModelChildModelDetail oSource = (ComplexModelChildModelDetail)SourceObject;

            oParentScene = oSource.oParentScene;
            oModel = oSource.oModel;
            iModelBackendID = oSource.iModelBackendID;
            sModelID = oSource.sModelID;
            sChildID = oSource.sChildID;
            oRotationalAngle = oSource.oRotationalAngle;
            bMirror = oSource.bMirror;
            bFlip = oSource.bFlip;
            bVisible = oSource.bVisible;
        }

        /// <summary>
        /// Deep copies data from the SourceObject to the current object
        /// </summary>
        /// <param name="SourceObject">Object to copy from</param>
        public override void DeepCopy(object SourceObject)
        {
            base.DeepCopy(SourceObject);

            ComplexModelChildModelDetail oSource = (ComplexModelChildModelDetail)SourceObject;

            // The scene stays shared even in a deep copy; only the model and angle are duplicated.
            oParentScene = oSource.oParentScene;

            // A null source model leaves this object's own model in place instead of clearing it;
            // the same holds for the rotational angle below.
            if (oSource.oModel != null)
               oModel = (AModel)oSource.oModel.DeepClone();

            iModelBackendID = oSource.iModelBackendID;
            sModelID = oSource.sModelID;
            sChildID = oSource.sChildID;

            if (oSource.oRotationalAngle != null)
                oRotationalAngle = (AValue)oSource.oRotationalAngle.DeepClone();

            bMirror = oSource.bMirror;
            bFlip = oSource.bFlip;
            bVisible = oSource.bVisible;
        }

        /// <summary>
        /// Loads data from the SourceData
        /// </summary>
        /// <param name="SourceNode">Node to load from</param>
        /// <example>
        /// <code>
        ///   &lt;ComplexModelChildModelDetail
        ///       ChildID="string" 
        ///       ModelID="string"
        ///       ModelBackendID="int"
        ///       Visible="bool"
        ///       Mirror="bool"
        ///       Flip="bool"&gt;
        ///     &lt;RotationalAngle&gt;
        ///       &lt;!--Refer to RotationalAngle EDML Document--&gt;
        ///     &lt;/RotationalAngle&gt;   
        ///   &lt;/ComplexModelChildModelDetail&gt;
        /// </code>
        /// </example>
        public override void LoadFromEDML(System.Xml.XmlElement SourceNode)
        {
            // Base state is read from the enclosing element, which is expected to be the wrapper
            // element this node was placed into.
            if ((SourceNode.ParentNode != null) && (SourceNode.ParentNode.NodeType == XmlNodeType.Element))
                base.LoadFromEDML((XmlElement)SourceNode.ParentNode);

            // A node with any other name is ignored silently, leaving the current values
            // unchanged.
            if (SourceNode.Name == EDMLRootNodeName)
            {
                foreach (XmlAttribute oAttribute in SourceNode.Attributes)
                {
                    switch (oAttribute.Name)
                    {
                        // Attributes go through the property setters, so loading ModelID resolves
                        // the model when a scene is already set.
                        case "ChildID":
                            ChildID = oAttribute.Value;
                            break;

                        case "ModelID":
                            ModelID = oAttribute.Value;
                            break;

                        case "ModelBackendID":
                            // Int32.Parse and Boolean.Parse throw on malformed text, for example
                            // "yes" for Visible; absent attributes keep their defaults.
                            ModelBackendID = Int32.Parse(oAttribute.Value);
                            break;

                        case "Visible":
                            Visible = Boolean.Parse(oAttribute.Value);
                            break;

                        case "Mirror":
                            Mirror = Boolean.Parse(oAttribute.Value);
                            break;

                        case "Flip":
                            Flip = Boolean.Parse(oAttribute.Value);
                            break;
                    }
                }

                // Typed as XmlElement, so a comment or text node directly inside this element
                // would fail the cast during enumeration.
                foreach (XmlElement oNode in SourceNode.ChildNodes)
                {
                    switch (oNode.Name)
                    {
                        case "RotationalAngle":
                            // The angle itself is the first child of the RotationalAngle wrapper,
                            // mirroring how GenerateEDML nests it.
                            RotationalAngle = AValue.GetFromEDML((XmlElement)oNode.FirstChild);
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
        ///   &lt;ComplexModelChildModelDetail
        ///       ChildID="string" 
        ///       ModelID="string"
        ///       ModelBackendID="int"
        ///       Visible="bool"
        ///       Mirror="bool"
        ///       Flip="bool"&gt;
        ///     &lt;RotationalAngle&gt;
        ///       &lt;!--Refer to RotationalAngle EDML Document--&gt;
        ///     &lt;/RotationalAngle&gt;   
        ///   &lt;/ComplexModelChildModelDetail&gt;
        /// </code>
        /// </example>
        public override XmlElement GenerateEDML(XmlDocument ParentDocument, XmlNode ParentNode)
        {
            XmlElement oElement = ParentDocument.CreateElement(EDMLRootNodeName);
            // Only IDs are written, not the model itself; on load the model is found again through
            // ModelID and the parent scene.
            oElement.SetAttribute("ChildID", ChildID);
            oElement.SetAttribute("ModelID", ModelID);
            // Boolean values are written as "True" or "False", which Boolean.Parse reads back on
            // load.
            oElement.SetAttribute("ModelBackendID", ModelBackendID.ToString());
            oElement.SetAttribute("Visible", Visible.ToString());
            oElement.SetAttribute("Mirror", Mirror.ToString());
            oElement.SetAttribute("Flip", Flip.ToString());

            // A null angle writes no RotationalAngle element, so loading that output leaves the
            // angle null.
            if (RotationalAngle != null)
            {
                oElement.AppendChild(ParentDocument.CreateElement("RotationalAngle"));
                // LastChild is the wrapper just appended, so the angle is nested one level inside
                // it.
                oElement.LastChild.AppendChild(RotationalAngle.GenerateEDML(ParentDocument, oElement.LastChild));
            }

            return oElement;
        }

        /// <summary>
        /// Whether the sent detail matches this detail
        /// </summary>
        /// <param name="Other">Detail to match against</param>
        public bool Matches(ComplexModelChildModelDetail Other)
        {
            //If no valid backend ID is defined, use the ChildID
            if ((iModelBackendID <= 0) || (Other.iModelBackendID <= 0))
                return (this.ChildID == Other.ChildID);

            // Both sides have a positive backend ID, so the ChildID is ignored; for example IDs 7
            // and 7 match even with differing ChildIDs.
            return (this.iModelBackendID == Other.iModelBackendID);
        }
    }
}
