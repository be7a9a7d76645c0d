/*
 * Defines the abstract base for model elements that are read from and written to EDML XML and that
 * can be turned into CodeDom class source. GetFromEDML picks the concrete model from the Type
 * attribute and hands XML to LoadFromEDML, which fills the ID and flag attributes and rebuilds the
 * property, component, anchor point and connection point lists; GenerateEDML writes the same
 * attributes and lists back out. GenerateDeclaration turns those same lists into a class
 * declaration with a constructor, a Recalculate method and optional helper overrides;
 * GenerateStandaloneScript wraps it in a namespace with imports, and CompileDeclaration compiles
 * it. The ParentScene setter keeps the scene's model lists in step with the model, and the setters
 * report changes through OnPropertyChanged and the specific change events.
 */
using System;
using System.IO;
using System.Xml;
using System.Windows.Forms;
using System.Collections.Generic;
using System.Drawing.Drawing2D;
using System.CodeDom;
using System.CodeDom.Compiler;
using ZALDETIA.EDMLCore.Elements.Component;
using ZALDETIA.EDMLCore.Elements.ConnectionPoint;
using ZALDETIA.EDMLCore.Elements.Property;
using ZALDETIA.EDMLCore.Elements.Shape;
using ZALDETIA.EDMLCore.Elements.Scene;
using ZALDETIA.EDMLCore.Services;
using WeltaRia;
using WeltaRia.PKLibrary;

namespace ZALDETIA.EDMLCore.Elements.Model
{
    /// <summary>
    /// Subclasses must override Type so that it matches their runtime class, because ParentScene
    /// casts this to SimpleModel or ComplexModel according to Type.
    /// </summary>
    public abstract class AModel : AEDMLElement
    {
        /// <summary>
        /// Element name used both to recognise a model node when loading and to name the element
        /// GenerateEDML creates.
        /// </summary>
        public const string EDMLRootNodeName = "Model";

        #region Getting EDML Method
        /// <summary>
        /// Returns null when the element is not named Model, has no Type attribute, or names a type
        /// with no case here, such as NotSpecified. The concrete instance is built first and then
        /// asked to load itself from the element's first child. Any failure inside the try,
        /// including an unknown Type text rejected by Enum.Parse or a first child that is not an
        /// element, is rethrown as a general Exception that keeps the original as its inner
        /// exception.
        /// </summary>
        public static AModel GetFromEDML(XmlElement SourceNode)
        {
            AModel ReturnValue = null;

            if (SourceNode.Name == EDMLRootNodeName)
            {
                XmlAttribute AttributeNode = SourceNode.GetAttributeNode("Type");

                if (AttributeNode != null)
                {
                    try
                    {
                        // Enum.Parse is case-sensitive here, so the attribute must match the enum
                        // member name exactly, as written by GenerateEDML through Type.ToString().
                        switch ((ModelTypes)Enum.Parse(typeof(ModelTypes), AttributeNode.Value))
                        {
                            case ModelTypes.SimpleModel:
                                ReturnValue = new SimpleModel();
                                // LoadFromEDML receives the first child, not SourceNode itself; it
                                // reaches the outer element again through ParentNode for the base
                                // element's data.
                                ReturnValue.LoadFromEDML((XmlElement)SourceNode.FirstChild);
                                break;
                            case ModelTypes.ComplexModel:
                                ReturnValue = new ComplexModel();
                                ReturnValue.LoadFromEDML((XmlElement)SourceNode.FirstChild);
                                break;
                        }
                    }
                    catch (Exception ExceptionError)
                    {
                        throw (new Exception("Error occured while parsing XML document", ExceptionError));
                    }
                }
            }

            return (ReturnValue);
        }
        #endregion
        #region EDML Property Modification Event
        /// <summary>
        /// Immutable carrier for one property change: the kind of change and the property involved,
        /// both fixed at construction.
        /// </summary>
        public class EDMLPropertiesModifiedEventArgs : EventArgs
        {
            public enum EDMLPropertyModificationTypes
            {
                NotSpecified,
                PropertyAdded,
                PropertyRemoved,
                PropertyModified
            }

            private EDMLPropertyModificationTypes oModificationType;
            private AProperty oNewProperty;

            public EDMLPropertiesModifiedEventArgs(EDMLPropertyModificationTypes NewModificationType, AProperty NewNewProperty)
            {
                oModificationType = NewModificationType;
                oNewProperty = NewNewProperty;
            }

            public EDMLPropertyModificationTypes ModificationType
            {
                get
                {
                    return (oModificationType);
                }
            }

            public AProperty NewProperty
            {
                get
                {
                    return (oNewProperty);
                }
            }
        }

        /// <summary>
        /// Signature for handlers of property list modifications; it carries the
        /// EDMLPropertiesModifiedEventArgs above.
        /// </summary>
        public delegate void EDMLPropertiesModifiedHandler(object sender, EDMLPropertiesModifiedEventArgs e);
        #endregion

       
        /// <summary>
        /// Raised only through OnModelUpdated.
        /// </summary>
        public event ModelUpdatedHandler ModelUpdated;
        /// <summary>
        /// A public delegate field, not an event, so any caller can replace or clear it;
        /// RefreshGetRequestedVirtualValueDelegate rebuilds it from the current properties.
        /// </summary>
        public AProperty.GetRequestedVirtualValueDelegate GetRequestedVirtualValue;

        public event EventHandler InheritedTypeChanged;
        public event EventHandler FamilyModelChanged;
        public event EventHandler DefaultFamilyTypeChanged;
        public event EventHandler ParentSceneChanged;
        public delegate void ModelUpdatedHandler(object sender, EventArgs e);

        /// <summary>
        /// Defaults to -1; written out as the BackendID attribute by GenerateEDML.
        /// </summary>
        int iBackendID = -1;
        string sID = string.Empty;
        /// <summary>
        /// The four lists are created once and never replaced; their getters hand out these same
        /// instances, so callers edit them in place, and Copy, DeepCopy and LoadFromEDML clear and
        /// refill them rather than assigning new lists.
        /// </summary>
        List<AProperty> oProperties = new List<AProperty>();
        List<AComponent> oComponents = new List<AComponent>();
        List<AnchorConnectionPoint> oAnchorPoints = new List<AnchorConnectionPoint>();
        List<AConnectionPoint> oConnectionPoints = new List<AConnectionPoint>();

        string sInheritedType = "";
        bool bFamilyModel = false;
        string sDefaultFamilyType = "";
        private AScene oParentScene;
        /// <summary>
        /// Both shape flags default to true and are emitted into the generated constructor as
        /// AutoCalculateShape and CloseShape assignments.
        /// </summary>
        private bool bSetAutoCalculateShape = true;
        private bool bSetCloseShape = true;

        public AModel()
        {
        }

        /// <summary>
        /// Assigning a scene moves this model between scenes: it is removed from the old scene's
        /// list and added to the new one's, chosen by Type. Nothing happens when the same scene is
        /// assigned again. With Type NotSpecified neither list is touched, although the field still
        /// changes and the events still fire.
        /// </summary>
        public AScene ParentScene
        {
            get
            {
                return (oParentScene);
            }
            set
            {
                if (oParentScene != value)
                {
                    if (oParentScene != null)
                    {
                        switch (Type)
                        {
                            case ModelTypes.SimpleModel:
                                // The Contains checks keep the scene lists free of duplicates and
                                // make removal harmless when the model was never listed.
                                if (oParentScene.Models.Contains((SimpleModel)this)) oParentScene.Models.Remove((SimpleModel)this);
                                break;
                            case ModelTypes.ComplexModel:
                                if (oParentScene.ComplexModels.Contains((ComplexModel)this)) oParentScene.ComplexModels.Remove((ComplexModel)this);
                                break;
                        }
                    }
                    // The field is updated between the two list operations, so the old scene loses
                    // the model before the new one gains it.
                    oParentScene = value;
                    if (oParentScene != null)
                    {
                        switch (Type)
                        {
                            case ModelTypes.SimpleModel:
                                if (oParentScene.Models.Contains((SimpleModel)this) == false) oParentScene.Models.Add((SimpleModel)this);
                                break;
                            case ModelTypes.ComplexModel:
                                if (oParentScene.ComplexModels.Contains((ComplexModel)this) == false) oParentScene.ComplexModels.Add((ComplexModel)this);
                                break;
                        }
                    }
                    // Events fire only after both scene lists reflect the new assignment, so
                    // handlers see a consistent state.
                    OnParentSceneChanged();
                    OnPropertyChanged("ParentScene");
                }
            }
        }

        #region EDML Format Members
        /// <summary>
        /// Raises a change notification only when the value actually differs.
        /// </summary>
        public Int32 BackendID
        {
            get
            {
                return (iBackendID);
            }
            set
            {
                if (iBackendID != value)
                {
                    iBackendID = value;
                    OnPropertyChanged("BackendID");
                }
            }
        }

        /// <summary>
        /// Unlike the other setters, this one has no equality check, so assigning the same ID still
        /// raises the ID change notification. The ID also becomes the class name in
        /// GenerateDeclaration and is matched against InheritedType by GetInheritedModel.
        /// </summary>
        public string ID
        {
            get
            {
                return (sID);
            }
            set
            {
                sID = value;
                OnPropertyChanged("ID");
            }
        }

        public List<AProperty> Properties
        {
            get
            {
                return (oProperties);
            }
        }

        public List<AComponent> Components
        {
            get
            {
                return (oComponents);
            }
        }

        public List<AnchorConnectionPoint> AnchorPoints
        {
            get
            {
                return (oAnchorPoints);
            }
        }

        public List<AConnectionPoint> ConnectionPoints
        {
            get
            {
                return (oConnectionPoints);
            }
        }

        /// <summary>
        /// Holds the ID of the model this one inherits from; it drives both GetInheritedModel and
        /// the base type of the generated class.
        /// </summary>
        public string InheritedType
        {
            get
            {
                return (sInheritedType);
            }
            set
            {
                if (sInheritedType != value)
                {
                    sInheritedType = value;
                    // The specific change event fires before the general OnPropertyChanged
                    // notification, in the same order as FamilyModel and DefaultFamilyType.
                    OnInheritedTypeChanged();
                    OnPropertyChanged("InheritedType");
                }
            }
        }

        /// <summary>
        /// When true, GenerateDeclaration marks the generated class abstract.
        /// </summary>
        public bool FamilyModel
        {
            get
            {
                return (bFamilyModel);
            }
            set
            {
                if (bFamilyModel != value)
                {
                    bFamilyModel = value;
                    OnFamilyModelChanged();
                    OnPropertyChanged("FamilyModel");
                }
            }
        }

        public Boolean SetAutoCalculateShape
        {
            get
            {
                return (bSetAutoCalculateShape);
            }
            set
            {
                if (bSetAutoCalculateShape != value)
                {
                    bSetAutoCalculateShape = value;
                    OnPropertyChanged("SetAutoCalculateShape");
                }
            }
        }

        public Boolean SetCloseShape
        {
            get
            {
                return (bSetCloseShape);
            }
            set
            {
                if (bSetCloseShape != value)
                {
                    bSetCloseShape = value;
                    OnPropertyChanged("SetCloseShape");
                }
            }
        }

        public string DefaultFamilyType
        {
            get
            {
                return (sDefaultFamilyType);
            }
            set
            {
                if (sDefaultFamilyType != value)
                {
                    sDefaultFamilyType = value;
                    OnDefaultFamilyTypeChanged();
                    OnPropertyChanged("DefaultFamilyType");
                }
            }
        }


        #endregion
        #region Compilation and Standalone Script Generation Methods
        /// <summary>
        /// Kept for older callers; passes null parameters, which GenerateDeclaration treats as no
        /// script reduction.
        /// </summary>
        [Obsolete()]
        public bool CompileDeclaration(CodeDomProvider SourceProvider, CompilerParameters SourceParameters)
        {
            return (this.CompileDeclaration(SourceProvider, SourceParameters, null));
        }


        /// <summary>
        /// Generates source for the class declaration on its own, with C-style bracing and without
        /// namespace or imports, and compiles it with the given provider and parameters. Returns
        /// false when the declaration is null or when the compiler reports any error; warnings
        /// alone still give true. The compiler results themselves are not returned to the caller.
        /// </summary>
        public bool CompileDeclaration(CodeDomProvider SourceProvider, CompilerParameters SourceParameters, ScriptGenerationParameters ScriptGenerationParameters)
        {
            CodeTypeDeclaration oDeclaration = GenerateDeclaration(ScriptGenerationParameters);
            CompilerResults oCompilerResults = null;

            if (oDeclaration != null)
            {
                StringWriter oSourceStringWriter = new StringWriter();
                CodeGeneratorOptions oGeneratorOptions = new CodeGeneratorOptions();

                oGeneratorOptions.BracingStyle = "C";
                SourceProvider.GenerateCodeFromType(oDeclaration, oSourceStringWriter, oGeneratorOptions);

                // SourceParameters decides where the assembly goes and which references are
                // available, so any base type or helper the generated code uses must be resolvable
                // through it.
                oCompilerResults = SourceProvider.CompileAssemblyFromSource(SourceParameters, oSourceStringWriter.ToString());
                if (oCompilerResults.Errors.HasErrors)
                {
                    return (false);
                }
                else
                {
                    return (true);
                }
            }
            return (false);
        }

        /// <summary>
        /// Kept for older callers; forwards with null parameters.
        /// </summary>
        [Obsolete()]
        public virtual string GenerateStandaloneScript(CodeDomProvider SourceProvider)
        {
            return (this.GenerateStandaloneScript(SourceProvider, null));
        }

        /// <summary>
        /// Builds a compile unit with one namespace holding fixed imports and this model's
        /// declaration, and returns the generated source text without compiling it.
        /// </summary>
        public virtual string GenerateStandaloneScript(CodeDomProvider SourceProvider, ScriptGenerationParameters ScriptGenerationParameters)
        {
            CodeCompileUnit oCompileUnit = new CodeCompileUnit();
            // Every model is generated into the same fixed namespace, so two models with equal IDs
            // would produce clashing class names in one assembly.
            CodeNamespace oNameSpace = new CodeNamespace("WeltaRia.PKLibrary");
            TextWriter oSourceStringWriter = new StringWriter();
            CodeGeneratorOptions oGeneratorOptions = new CodeGeneratorOptions();

            oNameSpace.Imports.Add(new CodeNamespaceImport("System"));
            oNameSpace.Imports.Add(new CodeNamespaceImport("System.Collections.Generic"));
            oNameSpace.Imports.Add(new CodeNamespaceImport("System.ComponentModel"));
            oNameSpace.Imports.Add(new CodeNamespaceImport("System.Data"));
            oNameSpace.Imports.Add(new CodeNamespaceImport("System.Collections"));
            oNameSpace.Imports.Add(new CodeNamespaceImport("WeltaRia.PKLibrary"));
            oNameSpace.Imports.Add(new CodeNamespaceImport("Microsoft.VisualBasic"));
            oNameSpace.Imports.Add(new CodeNamespaceImport("WeltaRia"));
            oNameSpace.Imports.Add(new CodeNamespaceImport("ZALDETIA"));

            // The declaration is added unchecked; if an override of GenerateDeclaration returned
            // null, the provider would be handed a null type.
            oNameSpace.Types.Add(GenerateDeclaration(ScriptGenerationParameters));
            oCompileUnit.Namespaces.Add(oNameSpace);

            oGeneratorOptions.BracingStyle = "C";
            SourceProvider.GenerateCodeFromCompileUnit(oCompileUnit, oSourceStringWriter, oGeneratorOptions);
            return (oSourceStringWriter.ToString());
        }
        #endregion
        #region Abstract Member Declarations
        /// <summary>
        /// Base value is NotSpecified; GetFromEDML, ParentScene and the Type attribute in
        /// GenerateEDML all depend on subclasses overriding it.
        /// </summary>
        public virtual ModelTypes Type
        {
            get
            {
                return (ModelTypes.NotSpecified);
            }
        }

        /// <summary>
        /// Linear search that returns the first property whose ID equals SourceID exactly, using
        /// ordinal case-sensitive comparison, or null when none matches.
        /// </summary>
        public virtual AProperty GetProperty(string SourceID)
        {
            foreach (AProperty oProperty in oProperties)
            {
                if (oProperty.ID == SourceID) return (oProperty);
            }

            return (null);
        }

        /// <summary>
        /// Collects this model's own connection points first and then, recursively, those of each
        /// model up the InheritedType chain, so for A inheriting B the result is A's points
        /// followed by B's. The chain must not lead back to a model already visited, or the
        /// recursion never ends.
        /// </summary>
        public AConnectionPoint[] GetAllConnectionPoints()
        {
            List<AConnectionPoint> oReturnValue = new List<AConnectionPoint>();
            AModel oInheritedModel;

            oReturnValue.AddRange(this.ConnectionPoints);

            oInheritedModel = GetInheritedModel();
            if (oInheritedModel != null)
            {
                oReturnValue.AddRange(oInheritedModel.GetAllConnectionPoints());
            }

            return (oReturnValue.ToArray());
        }

        /// <summary>
        /// Merges every property's GetRequestedVirtualValue into one multicast delegate.
        /// Delegate.Combine skips null entries and returns null for an empty list, so a model
        /// without properties ends with a null delegate. Invoking a multicast delegate that returns
        /// a value yields the last handler's result.
        /// </summary>
        private void RefreshGetRequestedVirtualValueDelegate()
        {
            List<AProperty.GetRequestedVirtualValueDelegate> oDelegates = new List<AProperty.GetRequestedVirtualValueDelegate>();

            foreach (AProperty oProperty in this.Properties)
            {
                oDelegates.Add(oProperty.GetRequestedVirtualValue);
            }

            this.GetRequestedVirtualValue = (AProperty.GetRequestedVirtualValueDelegate)Delegate.Combine(oDelegates.ToArray());
        }

        /// <summary>
        /// Only the scene's Models list is searched, and the first model whose ID equals
        /// InheritedType wins; without a parent scene the result is null.
        /// </summary>
        private AModel GetInheritedModel()
        {
            if (ParentScene != null)
            {
                foreach (AModel oModel in ParentScene.Models)
                {
                    if (oModel.ID == InheritedType)
                    {
                        return (oModel);
                    }
                }
            }
            return (null);
        }
        #endregion
        #region Event Firing Methods
        /// <summary>
        /// Each event helper checks for subscribers before invoking and passes a fresh EventArgs;
        /// they are virtual so subclasses can add behaviour around the notification.
        /// </summary>
        protected virtual void OnModelUpdated()
        {
            if (ModelUpdated != null) ModelUpdated(this, new EventArgs());
        }

        protected virtual void OnParentSceneChanged()
        {
            if (ParentSceneChanged != null) ParentSceneChanged(this, new EventArgs());
        }

        protected virtual void OnInheritedTypeChanged()
        {
            if (InheritedTypeChanged != null) InheritedTypeChanged(this, new EventArgs());
        }

        protected virtual void OnFamilyModelChanged()
        {
            if (FamilyModelChanged != null) FamilyModelChanged(this, new EventArgs());
        }

        protected virtual void OnDefaultFamilyTypeChanged()
        {
            if (DefaultFamilyTypeChanged != null) DefaultFamilyTypeChanged(this, new EventArgs());
        }
        #endregion

        #region Object Management Methods
        public override EDMLElementTypes EDMLElementType
        {
            get
            {
                return (EDMLElementTypes.Model);
            }
        }

        /// <summary>
        /// Shallow copy: the four lists are refilled with the same element instances as the source,
        /// so both models then share them. Fields are written directly, so no change events fire
        /// and the shared ParentScene is not added to any scene list. The cast throws
        /// InvalidCastException when SourceObject is not an AModel.
        /// </summary>
        public override void Copy(object SourceObject)
        {
            base.Copy(SourceObject);

            AModel oSourceModel = (AModel)SourceObject;

            // Clearing before refilling keeps any existing list reference valid for callers that
            // hold it.
            this.Properties.Clear();
            foreach (AProperty oProperty in oSourceModel.Properties)
            {
                this.Properties.Add(oProperty);
            }

            this.Components.Clear();
            foreach (AComponent oComponent in oSourceModel.Components)
            {
                this.Components.Add(oComponent);
            }

            this.AnchorPoints.Clear();
            foreach (AnchorConnectionPoint oPoint in oSourceModel.AnchorPoints)
            {
                this.AnchorPoints.Add(oPoint);
            }

            this.ConnectionPoints.Clear();
            foreach (AConnectionPoint oPoint in oSourceModel.ConnectionPoints)
            {
                this.ConnectionPoints.Add(oPoint);
            }

            // SetAutoCalculateShape and SetCloseShape are not among the fields assigned here.
            iBackendID = oSourceModel.iBackendID;
            sID = oSourceModel.sID;
            sInheritedType = oSourceModel.sInheritedType;
            bFamilyModel = oSourceModel.bFamilyModel;
            sDefaultFamilyType = oSourceModel.sDefaultFamilyType;
            oParentScene = oSourceModel.oParentScene;
        }

        /// <summary>
        /// Same as Copy except that each list entry is replaced by its own DeepClone, so edits to
        /// the copy's elements do not reach the source. ParentScene is still shared by reference
        /// and not registered in the scene.
        /// </summary>
        public override void DeepCopy(object SourceObject)
        {
            base.DeepCopy(SourceObject);

            AModel oSourceModel = (AModel)SourceObject;

            this.Properties.Clear();
            foreach (AProperty oProperty in oSourceModel.Properties)
            {
                this.Properties.Add((AProperty)oProperty.DeepClone());
            }

            this.Components.Clear();
            foreach (AComponent oComponent in oSourceModel.Components)
            {
                this.Components.Add((AComponent)oComponent.DeepClone());
            }

            this.AnchorPoints.Clear();
            foreach (AnchorConnectionPoint oPoint in oSourceModel.AnchorPoints)
            {
                this.AnchorPoints.Add((AnchorConnectionPoint)oPoint.DeepClone());
            }

            this.ConnectionPoints.Clear();
            foreach (AConnectionPoint oPoint in oSourceModel.ConnectionPoints)
            {
                this.ConnectionPoints.Add((AConnectionPoint)oPoint.DeepClone());
            }

            iBackendID = oSourceModel.iBackendID;
            sID = oSourceModel.sID;
            sInheritedType = oSourceModel.sInheritedType;
            bFamilyModel = oSourceModel.bFamilyModel;
            sDefaultFamilyType = oSourceModel.sDefaultFamilyType;
            oParentScene = oSourceModel.oParentScene;
        }

        /// <summary>
        /// The parent element, when there is one, goes to the base loader first; the rest runs only
        /// if SourceNode itself is named Model. Attributes go through the public setters, so each
        /// recognised one raises its change notifications; unknown attribute names are ignored. The
        /// flag attributes use bool.Parse, which accepts True or False in any case and throws
        /// FormatException otherwise.
        /// </summary>
        public override void LoadFromEDML(XmlElement SourceNode)
        {
            if ((SourceNode.ParentNode != null) && (SourceNode.ParentNode.NodeType == XmlNodeType.Element)) base.LoadFromEDML((XmlElement)SourceNode.ParentNode);

            if (SourceNode.Name == EDMLRootNodeName)
            {
                foreach (XmlAttribute AttributeNode in SourceNode.Attributes)
                {
                    switch (AttributeNode.Name)
                    {
                        case "ID":
                            this.ID = AttributeNode.Value;
                            break;
                        case "InheritedType":
                            this.InheritedType = AttributeNode.Value;
                            break;
                        case "FamilyModel":
                            this.FamilyModel = bool.Parse(AttributeNode.Value);
                            break;
                        case "DefaultFamilyType":
                            this.DefaultFamilyType = AttributeNode.Value;
                            break;
                        case "SetAutoCalculateShape":
                            this.SetAutoCalculateShape = bool.Parse(AttributeNode.Value);
                            break;
                        case "SetCloseShape":
                            this.SetCloseShape = bool.Parse(AttributeNode.Value);
                            break;
                    }
                }

                // Each child node is cast to XmlElement by the foreach, so the model element must
                // contain only elements; a comment or text node would throw InvalidCastException.
                // A section that is present replaces the existing list, while an absent section
                // leaves that list as it was.
                foreach (XmlElement NodeElement in SourceNode.ChildNodes)
                {
                    switch (NodeElement.Name)
                    {
                        case "Properties":
                            this.Properties.Clear();
                            foreach (XmlElement PropertyElement in NodeElement.ChildNodes)
                            {
                                // Children the factory cannot turn into a property return null and
                                // are skipped.
                                AProperty oProperty = AProperty.GetFromEDML(PropertyElement);
                                if (oProperty != null)
                                {
                                    this.Properties.Add(oProperty);
                                }
                            }
                            break;
                        case "Components":
                            this.Components.Clear();
                            foreach (XmlElement ComponentElement in NodeElement.ChildNodes)
                            {
                                AComponent oComponent = AComponent.GetFromEDML(ComponentElement);
                                if (oComponent != null)
                                {
                                    this.Components.Add(oComponent);
                                }
                            }
                            break;
                        case "AnchorPoints":
                            this.AnchorPoints.Clear();
                            foreach (XmlElement ConnectionPointElement in NodeElement.ChildNodes)
                            {
                                // The as-cast drops any connection point that is not an
                                // AnchorConnectionPoint, so only anchors end up in this list.
                                AnchorConnectionPoint oCP = AConnectionPoint.GetFromEDML(ConnectionPointElement) as AnchorConnectionPoint;
                                if (oCP != null)
                                {
                                    this.AnchorPoints.Add(oCP);
                                }
                            }
                            break;
                        case "ConnectionPoints":
                            this.ConnectionPoints.Clear();
                            foreach (XmlElement ConnectionPointElement in NodeElement.ChildNodes)
                            {
                                // Unlike the anchor case, a direct cast is used here, so any
                                // non-null point the factory returns is kept.
                                AConnectionPoint oCP = (AConnectionPoint)AConnectionPoint.GetFromEDML(ConnectionPointElement);
                                if (oCP != null)
                                {
                                    this.ConnectionPoints.Add(oCP);
                                }
                            }
                            break;
                    }
                }
            }
        }

        /// <summary>
        /// Builds a detached Model element; ParentNode is not used and the caller must append the
        /// result. Booleans are written as True or False and Type as its enum name, which
        /// LoadFromEDML and GetFromEDML parse back. Each list section is written only when
        /// non-empty, so loading the output leaves an empty list untouched rather than clearing it.
        /// </summary>
        public override XmlElement GenerateEDML(XmlDocument ParentDocument, XmlNode ParentNode)
        {
            XmlElement ReturnValue = ParentDocument.CreateElement(EDMLRootNodeName);

            ReturnValue.SetAttribute("BackendID", this.BackendID.ToString());
            ReturnValue.SetAttribute("ID", this.ID);
            ReturnValue.SetAttribute("Type", this.Type.ToString());
            ReturnValue.SetAttribute("InheritedType", InheritedType);
            ReturnValue.SetAttribute("FamilyModel", FamilyModel.ToString());
            ReturnValue.SetAttribute("DefaultFamilyType", DefaultFamilyType);
            ReturnValue.SetAttribute("SetAutoCalculateShape", SetAutoCalculateShape.ToString());
            ReturnValue.SetAttribute("SetCloseShape", SetCloseShape.ToString());

            if (Properties.Count > 0)
            {
                // LastChild is the section element just appended, so every child generated in the
                // loop below lands inside it.
                ReturnValue.AppendChild(ParentDocument.CreateElement("Properties"));

                foreach (AProperty Property in this.Properties)
                {
                    ReturnValue.LastChild.AppendChild(Property.GenerateEDML(ParentDocument, ReturnValue.LastChild));
                }
            }

            if (this.Components.Count > 0)
            {
                ReturnValue.AppendChild(ParentDocument.CreateElement("Components"));

                foreach (AComponent Component in this.Components)
                {
                    ReturnValue.LastChild.AppendChild(Component.GenerateEDML(ParentDocument, ReturnValue.LastChild));
                }
            }

            if (this.AnchorPoints.Count > 0)
            {
                ReturnValue.AppendChild(ParentDocument.CreateElement("AnchorPoints"));

                foreach (AnchorConnectionPoint Point in this.AnchorPoints)
                {
                    ReturnValue.LastChild.AppendChild(Point.GenerateEDML(ParentDocument, ReturnValue.LastChild));
                }
            }

            if (this.ConnectionPoints.Count > 0)
            {
                ReturnValue.AppendChild(ParentDocument.CreateElement("ConnectionPoints"));

                foreach (AConnectionPoint Point in this.ConnectionPoints)
                {
                    ReturnValue.LastChild.AppendChild(Point.GenerateEDML(ParentDocument, ReturnValue.LastChild));
                }
            }

            return (ReturnValue);
        }

        /// <summary>
        /// Kept for older callers; null parameters mean no script reduction.
        /// </summary>
        [Obsolete()]
        public virtual CodeTypeDeclaration GenerateDeclaration()
        {
            return (this.GenerateDeclaration(null));
        }

        /// <summary>
        /// Builds a class named after ID with a constructor, a Recalculate method and, depending on
        /// the model's contents and on ScriptGenerationParameters, helpers for drawing, property
        /// access, components, anchor points, connection points and translation. Null parameters
        /// are treated like a version that does not allow script reduction, so the fuller set of
        /// helpers is emitted. Statements are emitted in list order, so reordering the model's
        /// lists reorders the generated code.
        /// </summary>
        public virtual CodeTypeDeclaration GenerateDeclaration(ScriptGenerationParameters ScriptGenerationParameters)
        {
            CodeTypeDeclaration NewCodeType = new CodeTypeDeclaration();
            CodeConstructor NewConstructor;
            CodeMemberMethod RecalculateMethod;

            NewCodeType.IsClass = true;
            NewCodeType.Name = this.ID;
            if (this.FamilyModel == true)
            {
                NewCodeType.Attributes = MemberAttributes.Abstract;
            }

            // An inherited type that CoreRoutines can resolve is added as a real type reference;
            // otherwise the name is emitted as given and must resolve when the source is compiled.
            // Without an inherited type the class derives from AEDMLElement.
            if (InheritedType.Length > 0)
            {
                Type oInheritedSystemType = CoreRoutines.GetTypeFromName(InheritedType);
                if (oInheritedSystemType != null)
                {
                    NewCodeType.BaseTypes.Add(oInheritedSystemType);
                }
                else
                {
                    NewCodeType.BaseTypes.Add(InheritedType);
                }
            }
            else
            {
                NewCodeType.BaseTypes.Add("AEDMLElement");
            }

            NewConstructor = new CodeConstructor();
            NewConstructor.Attributes = MemberAttributes.Public;
            // The constructor passes true to its base constructor only for a direct AEDMLElement
            // subclass under a version that allows script reduction.
            if ((String.IsNullOrEmpty(InheritedType)) && (ScriptGenerationParameters != null) && (ScriptGenerationParameters.ValidVersionForEDMLScriptReduction))
            {
                NewConstructor.BaseConstructorArgs.Add(new CodePrimitiveExpression(true));
            }

            foreach (AProperty Property in this.Properties)
            {
                // The cast result is used after checking Type, so a property reporting
                // StandardProperty must really be one, or oSP is null and the default value access
                // throws.
                StandardProperty oSP = Property as StandardProperty;
                if (Property.Type == PropertyTypes.StandardProperty)
                {
                    if (oSP.DefaultValue != null)
                    {
                        // Only standard properties with a default value get an initialiser: the
                        // property's pre statements, then this.<property ID> assigned the default
                        // expression, then its post statements.
                        NewConstructor.Statements.AddRange(oSP.GenerateFieldMemeberPreStatements());
                        NewConstructor.Statements.Add(new CodeAssignStatement(new CodeFieldReferenceExpression(new CodeThisReferenceExpression(), oSP.ID), oSP.DefaultValue.GenerateExpression()));
                        NewConstructor.Statements.AddRange(oSP.GenerateFieldMemeberPostStatements());
                    }
                }
            }

            // Each connection point is added under its ID to both ConnectionPoints and
            // BaseConnectionPoints in the generated constructor, wrapped by the point's pre and
            // post statements. The creation expression is generated twice, so the two collections
            // receive separately evaluated point objects.
            foreach (AConnectionPoint ConnectionPoint in this.ConnectionPoints)
            {
                NewConstructor.Statements.AddRange(ConnectionPoint.Point.GeneratePreStatements());

                NewConstructor.Statements.Add(new CodeMethodInvokeExpression(new CodePropertyReferenceExpression(new CodeThisReferenceExpression(), "ConnectionPoints"),
                    "Add", new CodePrimitiveExpression(ConnectionPoint.ID), ConnectionPoint.Point.GeneratePointCreationExpression()));

                NewConstructor.Statements.Add(new CodeMethodInvokeExpression(new CodePropertyReferenceExpression(new CodeThisReferenceExpression(), "BaseConnectionPoints"),
                    "Add", new CodePrimitiveExpression(ConnectionPoint.ID), ConnectionPoint.Point.GeneratePointCreationExpression()));

                NewConstructor.Statements.AddRange(ConnectionPoint.Point.GeneratePostStatements());
            }

            // Exactly one of the two literal assignments is emitted, copying the model's flag into
            // the generated object.
            if (SetAutoCalculateShape)
            {
                NewConstructor.Statements.Add(new CodeAssignStatement(new CodePropertyReferenceExpression(new CodeThisReferenceExpression(), "AutoCalculateShape"), new CodePrimitiveExpression(true)));
            }
            else
            {
                NewConstructor.Statements.Add(new CodeAssignStatement(new CodePropertyReferenceExpression(new CodeThisReferenceExpression(), "AutoCalculateShape"), new CodePrimitiveExpression(false)));
            }

            if (SetCloseShape)
            {
                NewConstructor.Statements.Add(new CodeAssignStatement(new CodePropertyReferenceExpression(new CodeThisReferenceExpression(), "CloseShape"), new CodePrimitiveExpression(true)));
            }
            else
            {
                NewConstructor.Statements.Add(new CodeAssignStatement(new CodePropertyReferenceExpression(new CodeThisReferenceExpression(), "CloseShape"), new CodePrimitiveExpression(false)));
            }

            NewCodeType.Members.Add(NewConstructor);
            #region Create Properties
            // Each property and each anchor point may contribute a property member, a backing
            // field or both; a null from either generator is skipped.
            foreach (AProperty Property in this.Properties)
            {
                CodeMemberProperty NewPropertyMember = Property.GeneratePropertyMember();
                CodeMemberField NewFieldMember = Property.GenerateFieldMemeber();

                if (NewPropertyMember != null)
                {
                    NewCodeType.Members.Add(NewPropertyMember);
                }

                if (NewFieldMember != null)
                {
                    NewCodeType.Members.Add(NewFieldMember);
                }
            }
            foreach (AnchorConnectionPoint AnchorPoint in this.AnchorPoints)
            {
                CodeMemberProperty NewPropertyMember = AnchorPoint.GeneratePropertyMember();
                CodeMemberField NewFieldMember = AnchorPoint.GenerateFieldMemeber();

                if (NewPropertyMember != null)
                {
                    NewCodeType.Members.Add(NewPropertyMember);
                }

                if (NewFieldMember != null)
                {
                    NewCodeType.Members.Add(NewFieldMember);
                }
            }
            #endregion
            #region Create Recalculate Method
            // The shell comes from CoreRoutines; the statements below rely on it declaring the
            // parameters RecalculationSource, LastRecalculationSource and RecalculationDirection,
            // which the final OnRecalculated call passes on.
            RecalculateMethod = CoreRoutines.GenerateRecalculateMethod();

            // Three separate passes mean every component's pre statements run before any component
            // is added, and every post statement runs after all are added.
            foreach (AComponent Component in this.Components)
            {
                foreach (CodeStatement Statement in Component.GeneratePreStatements())
                {
                    RecalculateMethod.Statements.Add(Statement);
                }
            }

            foreach (AComponent Component in this.Components)
            {
                RecalculateMethod.Statements.AddRange(Component.GenerateAddComponentStatements(ScriptGenerationParameters));
            }

            foreach (AComponent Component in this.Components)
            {
                foreach (CodeStatement Statement in Component.GeneratePostStatements())
                {
                    RecalculateMethod.Statements.Add(Statement);
                }
            }
            #region Processing Connection Points
            // Recalculation overwrites each connection point entry by ID through the indexer,
            // updating the entries the constructor created with Add.
            foreach (AConnectionPoint ConnectionPoint in this.ConnectionPoints)
            {
                RecalculateMethod.Statements.AddRange(ConnectionPoint.Point.GeneratePreStatements());

                RecalculateMethod.Statements.Add(new CodeAssignStatement(
                    new CodeArrayIndexerExpression(new CodePropertyReferenceExpression(new CodeThisReferenceExpression(), "ConnectionPoints"), new CodePrimitiveExpression(ConnectionPoint.ID)),
                    ConnectionPoint.Point.GeneratePointCreationExpression()));

                RecalculateMethod.Statements.Add(new CodeAssignStatement(
                   new CodeArrayIndexerExpression(new CodePropertyReferenceExpression(new CodeThisReferenceExpression(), "BaseConnectionPoints"), new CodePrimitiveExpression(ConnectionPoint.ID)),
                   ConnectionPoint.Point.GeneratePointCreationExpression()));

                RecalculateMethod.Statements.AddRange(ConnectionPoint.Point.GeneratePostStatements());
            }
            #endregion
            #region Processing Anchor Points
            // For each anchor point, a non-null anchored object is recalculated first, then its
            // components are moved so that its connection point named ConnectionPointID lands on
            // this model's anchor position. For an anchor at (10, 5) and a connection point at (2,
            // 3), the translation is (8, 2), which maps (2, 3) onto (10, 5).
            foreach (AnchorConnectionPoint AnchorPoint in this.AnchorPoints)
            {
                RecalculateMethod.Statements.Add(new CodeConditionStatement(new CodeBinaryOperatorExpression(new CodePropertyReferenceExpression(new CodeThisReferenceExpression(), AnchorPoint.ID),
                    CodeBinaryOperatorType.IdentityInequality, new CodePrimitiveExpression(null)), new CodeExpressionStatement(new CodeMethodInvokeExpression(new CodePropertyReferenceExpression(new CodeThisReferenceExpression(), AnchorPoint.ID), "Recalculate"))));
                CodeConditionStatement NewCondition = new CodeConditionStatement(new CodeBinaryOperatorExpression(new CodePropertyReferenceExpression(new CodeThisReferenceExpression(), AnchorPoint.ID),
                    CodeBinaryOperatorType.IdentityInequality, new CodePrimitiveExpression(null)));
                NewCondition.TrueStatements.AddRange(AnchorPoint.Point.GeneratePreStatements());
                // fSX and fSY come from this model's anchor expression, fEX and fEY from the
                // anchored object's current connection point; each anchor's variables live inside
                // its own if block, so several anchors do not clash.
                NewCondition.TrueStatements.Add(new CodeVariableDeclarationStatement(typeof(float), "fSX", AnchorPoint.Point.X.GenerateExpression()));
                NewCondition.TrueStatements.Add(new CodeVariableDeclarationStatement(typeof(float), "fEX", new CodePropertyReferenceExpression(new CodePropertyReferenceExpression(new CodePropertyReferenceExpression(new CodeThisReferenceExpression(), AnchorPoint.ID), AnchorPoint.ConnectionPointID), "X")));
                NewCondition.TrueStatements.Add(new CodeVariableDeclarationStatement(typeof(float), "fSY", AnchorPoint.Point.Y.GenerateExpression()));
                NewCondition.TrueStatements.Add(new CodeVariableDeclarationStatement(typeof(float), "fEY", new CodePropertyReferenceExpression(new CodePropertyReferenceExpression(new CodePropertyReferenceExpression(new CodeThisReferenceExpression(), AnchorPoint.ID), AnchorPoint.ConnectionPointID), "Y")));
                NewCondition.TrueStatements.AddRange(AnchorPoint.Point.GeneratePostStatements());
                NewCondition.TrueStatements.Add(new CodeVariableDeclarationStatement(typeof(Matrix), "oConversionMatrix", new CodeObjectCreateExpression(typeof(Matrix))));
                NewCondition.TrueStatements.Add(new CodeMethodInvokeExpression(new CodeArgumentReferenceExpression("oConversionMatrix"),
                    "Translate", new CodeSnippetExpression("fSX - fEX"), new CodeSnippetExpression("fSY - fEY")));
                NewCondition.TrueStatements.Add(new CodeVariableDeclarationStatement(typeof(IEnumerator<IComponent>), "oComponentEnumerator",
                    new CodeMethodInvokeExpression(new CodePropertyReferenceExpression(new CodePropertyReferenceExpression(new CodeThisReferenceExpression(), AnchorPoint.ID), "Components"), "GetEnumerator")));

                // Empty init and increment snippets produce a loop that simply runs while the
                // enumerator's MoveNext returns true.
                CodeIterationStatement CompIteration = new CodeIterationStatement(new CodeSnippetStatement(""), new CodeMethodInvokeExpression(new CodeVariableReferenceExpression("oComponentEnumerator"), "MoveNext"), new CodeSnippetStatement(""));
                NewCondition.TrueStatements.Add(new CodeVariableDeclarationStatement(typeof(List<IComponent>), "oNewComponents", new CodeObjectCreateExpression(typeof(List<IComponent>))));

                // Transformed copies are collected in a separate list first, so the anchored
                // object's Components collection is not changed while it is being enumerated.
                CompIteration.Statements.Add(new CodeExpressionStatement(new CodeMethodInvokeExpression(new CodeArgumentReferenceExpression("oNewComponents"), "Add",
                    new CodeMethodInvokeExpression(new CodePropertyReferenceExpression(new CodeVariableReferenceExpression("oComponentEnumerator"), "Current"),
                    "GetTransformedComponent", new CodeArgumentReferenceExpression("oConversionMatrix")))));

                NewCondition.TrueStatements.Add(CompIteration);
                // The anchored object's components are cleared and refilled from the transformed
                // list, replacing the originals in place.
                NewCondition.TrueStatements.Add(new CodeMethodInvokeExpression(new CodePropertyReferenceExpression(new CodePropertyReferenceExpression(new CodeThisReferenceExpression(), AnchorPoint.ID), "Components"), "Clear"));

                NewCondition.TrueStatements.Add(new CodeVariableDeclarationStatement(typeof(IEnumerator<IComponent>), "oNewComponentEnumerator", new CodeMethodInvokeExpression(new CodeVariableReferenceExpression("oNewComponents"), "GetEnumerator")));

                CodeIterationStatement NewCompIteration = new CodeIterationStatement(new CodeSnippetStatement(""), new CodeMethodInvokeExpression(new CodeVariableReferenceExpression("oNewComponentEnumerator"), "MoveNext"), new CodeSnippetStatement(""));
                NewCompIteration.Statements.Add(new CodeMethodInvokeExpression(new CodePropertyReferenceExpression(new CodePropertyReferenceExpression(new CodeThisReferenceExpression(), AnchorPoint.ID), "Components"), "Add", new CodePropertyReferenceExpression(new CodeVariableReferenceExpression("oNewComponentEnumerator"), "Current")));

                NewCondition.TrueStatements.Add(NewCompIteration);

                RecalculateMethod.Statements.Add(NewCondition);
            }
            #endregion
            #region Process Properties From Components and call OnRecalculated
            // Called after all geometry has been updated, so properties derived from components
            // see the final positions; the member name must match the runtime base class exactly
            // as written.
            RecalculateMethod.Statements.Add(new CodeMethodInvokeExpression(new CodeThisReferenceExpression(), "RecalcuatePropertiesFromComponents"));
            RecalculateMethod.Statements.Add(new CodeMethodInvokeExpression(new CodeThisReferenceExpression(), "OnRecalculated", new CodeArgumentReferenceExpression("RecalculationSource"), new CodeArgumentReferenceExpression("LastRecalculationSource"), new CodeArgumentReferenceExpression("RecalculationDirection")));
            NewCodeType.Members.Add(RecalculateMethod);
            #endregion
            #endregion
            #region Create DrawMeLayers Method for Anchor Points
            // Emitted only when anchors exist: the generated method starts from base.DrawMeLayers
            // and then appends the layers of every non-null anchored object, relying on the
            // shell's oALLayers parameter.
            if (this.AnchorPoints.Count > 0)
            {
                CodeMemberMethod DrawMeLayersMethod = CoreRoutines.GenerateDrawMeLayersMethod();

                DrawMeLayersMethod.Statements.Add(new CodeVariableDeclarationStatement("ArrayList", "ReturnValue", new CodeObjectCreateExpression("ArrayList")));
                DrawMeLayersMethod.Statements.Add(new CodeMethodInvokeExpression(new CodeArgumentReferenceExpression("ReturnValue"), "AddRange", new CodeMethodInvokeExpression(new CodeBaseReferenceExpression(), "DrawMeLayers", new CodeArgumentReferenceExpression("oALLayers"))));

                foreach (AnchorConnectionPoint AnchorPoint in this.AnchorPoints)
                {
                    DrawMeLayersMethod.Statements.Add(new CodeConditionStatement(new CodeBinaryOperatorExpression(new CodePropertyReferenceExpression(new CodeThisReferenceExpression(), AnchorPoint.ID), CodeBinaryOperatorType.IdentityInequality, new CodePrimitiveExpression(null)), new CodeExpressionStatement(new CodeMethodInvokeExpression(new CodeArgumentReferenceExpression("ReturnValue"), "AddRange", new CodeMethodInvokeExpression(new CodePropertyReferenceExpression(new CodeThisReferenceExpression(), AnchorPoint.ID), "DrawMeLayers", new CodeArgumentReferenceExpression("oALLayers"))))));
                }

                DrawMeLayersMethod.Statements.Add(new CodeMethodReturnStatement(new CodeArgumentReferenceExpression("ReturnValue")));

                NewCodeType.Members.Add(DrawMeLayersMethod);
            }
            #endregion
            #region Create Get and Set Property Value Methods
            // Property helpers are emitted only when the model has properties. The names method
            // returns the property IDs in list order, and the set and get methods are built by
            // CoreRoutines from the same array; each helper is skipped if its generator returns
            // null.
            if (this.Properties.Count > 0)
            {
                CodeMemberMethod GetEDMLPropertyNamesMethod = CoreRoutines.GenerateGetAllEDMLPropertyNamesMethod();
                if (GetEDMLPropertyNamesMethod != null)
                {
                    List<CodeExpression> expressions = new List<CodeExpression>();

                    foreach (AProperty property in this.Properties)
                    {
                        expressions.Add(new CodePrimitiveExpression(property.ID));
                    }

                    GetEDMLPropertyNamesMethod.Statements.Add(new CodeMethodReturnStatement(new CodeArrayCreateExpression(new CodeTypeReference(typeof(string)), expressions.ToArray())));

                    NewCodeType.Members.Add(GetEDMLPropertyNamesMethod);
                }

                CodeMemberMethod SetEDMLPropertyValueMethod = CoreRoutines.GenerateSetPropertyValueMethod(this.Properties.ToArray());
                if (SetEDMLPropertyValueMethod != null)
                {
                    NewCodeType.Members.Add(SetEDMLPropertyValueMethod);
                }

                CodeMemberMethod GetEDMLPropertyValueMethod = CoreRoutines.GenerateGetPropertyValueMethod(this.Properties.ToArray());
                if (GetEDMLPropertyValueMethod != null)
                {
                    NewCodeType.Members.Add(GetEDMLPropertyValueMethod);
                }
            }
            #endregion
            #region Create Get All Components Method
            // Emitted whenever anchors exist, and also without anchors unless the parameters allow
            // script reduction.
            if ((this.AnchorPoints.Count > 0) || ((ScriptGenerationParameters == null) || (!ScriptGenerationParameters.ValidVersionForEDMLScriptReduction)))
            {
                CodeMemberMethod GetAllComponentsMethod = CoreRoutines.GenerateGetAllComponentsMethod();
                if (GetAllComponentsMethod != null)
                {
                    // The generated method first maps each own component through SourceMatrix,
                    // then adds each non-null anchored object's components, shifted onto the
                    // anchor position and mapped through SourceMatrix.
                    CodeVariableDeclarationStatement DeclStatement = new CodeVariableDeclarationStatement(typeof(List<IComponent>), "ReturnValue", new CodeObjectCreateExpression(typeof(List<IComponent>)));
                    GetAllComponentsMethod.Statements.Add(DeclStatement);
                    GetAllComponentsMethod.Statements.Add(new CodeVariableDeclarationStatement(typeof(IEnumerator<IComponent>), "oComponentEnumerator",
                        new CodeMethodInvokeExpression(new CodePropertyReferenceExpression(new CodeThisReferenceExpression(), "Components"), "GetEnumerator")));

                    CodeIterationStatement CompIteration = new CodeIterationStatement(new CodeSnippetStatement(""), new CodeMethodInvokeExpression(new CodeVariableReferenceExpression("oComponentEnumerator"), "MoveNext"), new CodeSnippetStatement(""));
                    CompIteration.Statements.Add(new CodeExpressionStatement(new CodeMethodInvokeExpression(new CodeArgumentReferenceExpression("ReturnValue"), "Add",
                        new CodeMethodInvokeExpression(new CodePropertyReferenceExpression(new CodeVariableReferenceExpression("oComponentEnumerator"), "Current"),
                        "GetTransformedComponent", new CodeArgumentReferenceExpression("SourceMatrix")))));

                    GetAllComponentsMethod.Statements.Add(CompIteration);

                    foreach (AnchorConnectionPoint AnchorPoint in this.AnchorPoints)
                    {
                        CodeConditionStatement NewCondition = new CodeConditionStatement(new CodeBinaryOperatorExpression(new CodePropertyReferenceExpression(new CodeThisReferenceExpression(), AnchorPoint.ID),
                            CodeBinaryOperatorType.IdentityInequality, new CodePrimitiveExpression(null)));
                        NewCondition.TrueStatements.AddRange(AnchorPoint.Point.GeneratePreStatements());
                        NewCondition.TrueStatements.Add(new CodeVariableDeclarationStatement(typeof(float), "fSX", AnchorPoint.Point.X.GenerateExpression()));
                        NewCondition.TrueStatements.Add(new CodeVariableDeclarationStatement(typeof(float), "fEX", new CodePropertyReferenceExpression(new CodePropertyReferenceExpression(new CodePropertyReferenceExpression(new CodeThisReferenceExpression(), AnchorPoint.ID), AnchorPoint.ConnectionPointID), "X")));
                        NewCondition.TrueStatements.Add(new CodeVariableDeclarationStatement(typeof(float), "fSY", AnchorPoint.Point.Y.GenerateExpression()));
                        NewCondition.TrueStatements.Add(new CodeVariableDeclarationStatement(typeof(float), "fEY", new CodePropertyReferenceExpression(new CodePropertyReferenceExpression(new CodePropertyReferenceExpression(new CodeThisReferenceExpression(), AnchorPoint.ID), AnchorPoint.ConnectionPointID), "Y")));
                        NewCondition.TrueStatements.AddRange(AnchorPoint.Point.GeneratePostStatements());
                        // The matrix starts as identity; Multiply and Translate both use the
                        // default prepend order, so points are shifted by the anchor offset first
                        // and then mapped by SourceMatrix.
                        NewCondition.TrueStatements.Add(new CodeVariableDeclarationStatement(typeof(Matrix), "oConversionMatrix", new CodeObjectCreateExpression(typeof(Matrix))));
                        NewCondition.TrueStatements.Add(new CodeMethodInvokeExpression(new CodeArgumentReferenceExpression("oConversionMatrix"), "Multiply", new CodeArgumentReferenceExpression("SourceMatrix")));
                        NewCondition.TrueStatements.Add(new CodeMethodInvokeExpression(new CodeArgumentReferenceExpression("oConversionMatrix"),
                            "Translate", new CodeSnippetExpression("fSX - fEX"), new CodeSnippetExpression("fSY - fEY")));
                        // The anchored object is referenced by its bare member name here, which
                        // resolves to the same member as this.<ID> inside the generated class.
                        NewCondition.TrueStatements.Add(new CodeVariableDeclarationStatement(typeof(IEnumerator<IComponent>), "oAnchorComponentEnumerator",
                            new CodeMethodInvokeExpression(new CodePropertyReferenceExpression(new CodeArgumentReferenceExpression(AnchorPoint.ID), "Components"), "GetEnumerator")));

                        CodeIterationStatement AnchorCompIteration = new CodeIterationStatement(new CodeSnippetStatement(""), new CodeMethodInvokeExpression(new CodeVariableReferenceExpression("oAnchorComponentEnumerator"), "MoveNext"), new CodeSnippetStatement(""));
                        AnchorCompIteration.Statements.Add(new CodeExpressionStatement(new CodeMethodInvokeExpression(new CodeArgumentReferenceExpression("ReturnValue"), "Add",
                            new CodeMethodInvokeExpression(new CodePropertyReferenceExpression(new CodeVariableReferenceExpression("oAnchorComponentEnumerator"), "Current"),
                            "GetTransformedComponent", new CodeVariableReferenceExpression("oConversionMatrix")))));

                        NewCondition.TrueStatements.Add(AnchorCompIteration);

                        GetAllComponentsMethod.Statements.Add(NewCondition);
                    }

                    GetAllComponentsMethod.Statements.Add(new CodeMethodReturnStatement(new CodeArgumentReferenceExpression("ReturnValue")));

                    NewCodeType.Members.Add(GetAllComponentsMethod);
                }
            }
            #endregion
            #region Create Get All Anchor Points Method
            // Emitted only when anchors exist; returns a list of (anchor ID, PointD) pairs
            // computed from each anchor's X and Y expressions, wrapped in the point's pre and post
            // statements.
            if (this.AnchorPoints.Count > 0)
            {
                CodeMemberMethod GetAllAnchorPointsMethod = CoreRoutines.GenerateGetAllAnchorPointsMethod();
                if (GetAllAnchorPointsMethod != null)
                {
                    CodeVariableDeclarationStatement DeclStatement = new CodeVariableDeclarationStatement(typeof(List<KeyValuePair<string, PointD>>), "ReturnValue", new CodeObjectCreateExpression(typeof(List<KeyValuePair<string, PointD>>)));
                    GetAllAnchorPointsMethod.Statements.Add(DeclStatement);

                    foreach (AnchorConnectionPoint AnchorPoint in this.AnchorPoints)
                    {
                        GetAllAnchorPointsMethod.Statements.AddRange(AnchorPoint.Point.GeneratePreStatements());
                        GetAllAnchorPointsMethod.Statements.Add(new CodeMethodInvokeExpression(new CodeVariableReferenceExpression("ReturnValue"), "Add",
                            new CodeObjectCreateExpression(typeof(KeyValuePair<string, PointD>), new CodePrimitiveExpression(AnchorPoint.ID), new CodeObjectCreateExpression("PointD", AnchorPoint.Point.X.GenerateExpression(), AnchorPoint.Point.Y.GenerateExpression()))));
                        GetAllAnchorPointsMethod.Statements.AddRange(AnchorPoint.Point.GeneratePostStatements());
                    }

                    GetAllAnchorPointsMethod.Statements.Add(new CodeMethodReturnStatement(new CodeArgumentReferenceExpression("ReturnValue")));

                    NewCodeType.Members.Add(GetAllAnchorPointsMethod);
                }
            }
            #endregion
            #region Create Get All Connection Points Method
            // Emitted only when connection points exist and the parameters do not allow script
            // reduction; the list holds (ID, PointD) pairs in the model's order.
            if (this.ConnectionPoints.Count > 0)
            {
                if ((ScriptGenerationParameters == null) || (ScriptGenerationParameters.ValidVersionForEDMLScriptReduction == false))
                {
                    CodeMemberMethod GetAllConnectionPointsMethod = CoreRoutines.GenerateGetAllConnectionPointsMethod();
                    if (GetAllConnectionPointsMethod != null)
                    {
                        CodeVariableDeclarationStatement DeclStatement = new CodeVariableDeclarationStatement(typeof(List<KeyValuePair<string, PointD>>), "ReturnValue", new CodeObjectCreateExpression(typeof(List<KeyValuePair<string, PointD>>)));
                        GetAllConnectionPointsMethod.Statements.Add(DeclStatement);

                        foreach (AConnectionPoint ConnectionPoint in this.ConnectionPoints)
                        {
                            GetAllConnectionPointsMethod.Statements.AddRange(ConnectionPoint.Point.GeneratePreStatements());
                            GetAllConnectionPointsMethod.Statements.Add(new CodeMethodInvokeExpression(new CodeVariableReferenceExpression("ReturnValue"), "Add",
                                new CodeObjectCreateExpression(typeof(KeyValuePair<string, PointD>), new CodePrimitiveExpression(ConnectionPoint.ID), new CodeObjectCreateExpression("PointD", ConnectionPoint.Point.X.GenerateExpression(), ConnectionPoint.Point.Y.GenerateExpression()))));
                            GetAllConnectionPointsMethod.Statements.AddRange(ConnectionPoint.Point.GeneratePostStatements());
                        }

                        GetAllConnectionPointsMethod.Statements.Add(new CodeMethodReturnStatement(new CodeArgumentReferenceExpression("ReturnValue")));

                        NewCodeType.Members.Add(GetAllConnectionPointsMethod);
                    }
                }
            }
            #endregion
            #region Create Translate Method
            // The generated override forwards ReferencePoint and DestinationPoint to every
            // non-null anchored object, so anchored parts move together with this model; the shell
            // from CoreRoutines must declare those parameter names.
            if (this.AnchorPoints.Count > 0)
            {
                CodeMemberMethod TranslateMethod = CoreRoutines.GenerateTranslateOverrideMethod();
                if (TranslateMethod != null)
                {
                    foreach (AnchorConnectionPoint AnchorPoint in this.AnchorPoints)
                    {
                        CodeConditionStatement NewCondition = new CodeConditionStatement(new CodeBinaryOperatorExpression(new CodePropertyReferenceExpression(new CodeThisReferenceExpression(), AnchorPoint.ID), CodeBinaryOperatorType.IdentityInequality, new CodePrimitiveExpression(null)));
                        NewCondition.TrueStatements.Add(new CodeMethodInvokeExpression(new CodePropertyReferenceExpression(new CodeThisReferenceExpression(), AnchorPoint.ID), "Translate", new CodeArgumentReferenceExpression("ReferencePoint"), new CodeArgumentReferenceExpression("DestinationPoint")));

                        TranslateMethod.Statements.Add(NewCondition);
                    }

                    NewCodeType.Members.Add(TranslateMethod);
                }
            }
            #endregion

            return (NewCodeType);
        }
        #endregion
    }
}
