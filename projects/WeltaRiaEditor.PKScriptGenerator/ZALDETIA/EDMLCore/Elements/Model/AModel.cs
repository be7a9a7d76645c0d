/*
 * Represents an editable EDML model that can be read from XML, written back to XML, and turned
 * into a CodeDOM class declaration for script generation. GetFromEDML reads the Type attribute of
 * a Model element to choose SimpleModel or ComplexModel, then hands the element's first child to
 * LoadFromEDML; GenerateEDML writes the same attributes and list sections back out. The model
 * keeps four live lists (properties, components, anchor points and connection points). The XML
 * loader, both copy methods and GenerateDeclaration each walk these lists in list order.
 * GenerateDeclaration builds a constructor, member properties and method overrides, and
 * CompileDeclaration or GenerateStandaloneScript turn that declaration into source text. The
 * ParentScene setter keeps the scene's Models or ComplexModels list in step with the model's own
 * scene reference.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Xml;
using ZALDETIA.EDMLCore.Elements;
using ZALDETIA.EDMLCore.Elements.Shape;
using ZALDETIA.EDMLCore.Elements.Layer;
using ZALDETIA.EDMLCore.Elements.Component;
using ZALDETIA.EDMLCore.Elements.Property;
using ZALDETIA.EDMLCore.Elements.Scene;
using ZALDETIA.EDMLCore.Elements.ConnectionPoint;
using System.Linq;
using System.CodeDom;
using System.CodeDom.Compiler;
using System.Drawing.Drawing2D;
using WeltaRia.PKLibrary;
using WeltaRiaEditor.PKScriptGenerator;

namespace ZALDETIA.EDMLCore.Elements.Model
{
    /// <summary>
    /// Generic model class
    /// </summary>
    public abstract class AModel : AEDMLElement
    {
        /// <summary>
        /// Root node name of the model object
        /// </summary>
        public const string EDMLRootNodeName = "Model";

        /// <summary>
        /// Current backend ID
        /// </summary>
        private int iBackendID = -1;

        /// <summary>
        /// Current ID
        /// </summary>
        private string sID = string.Empty;

        /// <summary>
        /// List of properties this model exposes
        /// </summary>
        private List<AProperty> oProperties = new List<AProperty>();

        /// <summary>
        /// List of internal components
        /// </summary>
        private List<AComponent> oComponents = new List<AComponent>();

        /// <summary>
        /// List of externally exposed anchor points
        /// </summary>
        private List<AnchorConnectionPoint> oAnchorPoints = new List<AnchorConnectionPoint>();

        /// <summary>
        /// List of externally exposed connection points
        /// </summary>
        private List<AConnectionPoint> oConnectionPoints = new List<AConnectionPoint>();

        /// <summary>
        /// Current value for the InheritedType property
        /// </summary>
        private string sInheritedType = "";

        /// <summary>
        /// Current value of the DefaultFamilyType property
        /// </summary>
        private string sDefaultFamilyType = "";

        /// <summary>
        /// Current value of the FamilyModel property
        /// </summary>
        private bool bFamilyModel = false;

        /// <summary>
        /// Optional - Scene this model belongs to
        /// </summary>
        private AScene oParentScene = null;

        /// <summary>
        /// Current Value of the SetAutoCalculateShape property
        /// </summary>
        private bool bSetAutoCalculateShape = true;

        /// <summary>
        /// Current Value of the SetCloseShape property
        /// </summary>
        private bool bSetCloseShape = true;

        /// <summary>
        /// Delegate used to retrieve the default value of an dynamic property during GetPropertyValue call
        /// </summary>
        public AProperty.GetRequestedVirtualValueDelegate GetRequestedVirtualValue;
        #region "Event Handlers"

        /// <summary>
        /// No member of this class calls OnModelUpdated, so this event fires only when a derived
        /// class calls that protected wrapper, which always sends an empty EventArgs.
        /// </summary>
        public event ModelUpdatedHandler ModelUpdated;
        /// <summary>
        /// Same shape as EventHandler: the sender is the model and the arguments carry no data.
        /// </summary>
        public delegate void ModelUpdatedHandler(object sender, System.EventArgs e);

        /// <summary>
        /// Raised by the InheritedType setter only when the value actually changes, and before the
        /// generic OnPropertyChanged notification. LoadFromEDML also raises it, because it assigns
        /// through that setter.
        /// </summary>
        public event EventHandler InheritedTypeChanged;

        /// <summary>
        /// Raised by the FamilyModel setter only on a real change. The flag decides whether
        /// GenerateDeclaration marks the generated class abstract.
        /// </summary>
        public event EventHandler FamilyModelChanged;

        /// <summary>
        /// Raised by the DefaultFamilyType setter only on a real change, including the change made
        /// while loading from EDML.
        /// </summary>
        public event EventHandler DefaultFamilyTypeChanged;

        /// <summary>
        /// Raised after the old and new scene lists have been updated, so a handler already finds
        /// this model in its new scene's list.
        /// </summary>
        public event EventHandler ParentSceneChanged;
        #endregion

        /// <summary>
        /// Pairs the kind of change made to a model's Properties collection with the property
        /// affected. Both values are fixed at construction and exposed read-only.
        /// </summary>
        public class EDMLPropertiesModifiedEventArgs : System.EventArgs
        {
            // Enumerator EDMLPropertyModificationTypes
            //
            // Details:
            // 		- Defines the list of possible modifications to the Properties collection
            public enum EDMLPropertyModificationTypes
            {
                /// <summary>Modification type unknown</summary>
                NotSpecified = 0,
                /// <summary>Property added</summary>
                PropertyAdded = 1,
                /// <summary>Property removed</summary>
                PropertyRemoved = 2,
                /// <summary>Property modified</summary>
                PropertyModified = 3,
            }

            /// <summary>Actual type of Property modification</summary>
            private EDMLPropertyModificationTypes oModificationType;

            /// <summary>Property that was added, removed or modified</summary>
            private AProperty oNewProperty;

            /// <summary>
            /// Initializes this instance.
            /// </summary>
            /// <param name="NewModificationType">New type of property modification</param>
            /// <param name="NewNewProperty">New property that was added, removed or modified</param>
            public EDMLPropertiesModifiedEventArgs(EDMLPropertyModificationTypes NewModificationType, AProperty NewNewProperty)
            {
                // Both values are stored as given; no validation is done, so a null property or
                // NotSpecified kind is kept as is.
                oModificationType = NewModificationType;
                oNewProperty = NewNewProperty;
            }

            /// <summary>Actual type of Property modification</summary>
            public EDMLPropertyModificationTypes ModificationType
            {
                // Read-only: the modification kind cannot change after the event arguments are
                // built.
                get
                {
                    return oModificationType;
                }
            }

            /// <summary>Property that was added, removed or modified</summary>
            public AProperty NewProperty
            {
                // Read-only reference to the property passed to the constructor; it may be null if
                // the caller passed null.
                get
                {
                    return oNewProperty;
                }
            }
        }

        /// <summary>
        /// Handler signature for property collection changes, carrying an
        /// EDMLPropertiesModifiedEventArgs instead of plain EventArgs.
        /// </summary>
        public delegate void EDMLPropertiesModifiedHandler(object sender, AModel.EDMLPropertiesModifiedEventArgs e);

        /// <summary>
        /// The lists and default values come from field initializers, which C# runs before the base
        /// constructor, so they already exist if the base constructor calls virtual members.
        /// </summary>
        public AModel()
            : base()
        {

        }

        /// <summary>
        /// Loads object based on the supplied XML element
        /// </summary>
        /// <param name="SourceNode">Valid XML element for this object</param>
        /// <returns>Valid AModel object if successful. Nothing otherwise.</returns>
        public static AModel GetFromEDML(XmlElement SourceNode)
        {
            // Null is returned when the element is not named Model, has no Type attribute, or
            // names a type other than Simple or Complex. For example, Type="NotSpecified" parses
            // but matches no case, so the result stays null.
            AModel oReturnValue = null;
            if (SourceNode.Name == EDMLRootNodeName)
            {
                XmlAttribute oTypeAttribute = SourceNode.GetAttributeNode("Type");
                if (oTypeAttribute != null)
                {
                    // Any failure inside this block is rethrown as a new Exception with the
                    // original kept as InnerException. This covers an unknown type name, a first
                    // child that is not an element, and any exception from LoadFromEDML.
                    try
                    {
                        // Enum.Parse is case-sensitive here and also accepts numeric strings. A
                        // name with no matching member throws, and that exception is wrapped by
                        // the catch below.
                        switch (((WeltaRiaEditor.EdmlModelTypes)Enum.Parse(typeof(WeltaRiaEditor.EdmlModelTypes), oTypeAttribute.Value)))
                        {
                            case WeltaRiaEditor.EdmlModelTypes.Simple:
                                {
                                    oReturnValue = new SimpleModel();
                                    // Only the first child node is passed on, not SourceNode
                                    // itself. LoadFromEDML then hands that child's parent, the
                                    // Model element, to the base loader.
                                    oReturnValue.LoadFromEDML((XmlElement)SourceNode.FirstChild);
                                    break;
                                }

                            case WeltaRiaEditor.EdmlModelTypes.Complex:
                                {
                                    oReturnValue = new ComplexModel();
                                    oReturnValue.LoadFromEDML((XmlElement)SourceNode.FirstChild);
                                    break;
                                }
                        }
                    }
                    catch (Exception oException)
                    {
                        throw new Exception("Error occured while parsing XML document", oException);
                    }
                }
            }
            return oReturnValue;
        }

        /// <summary>
        /// Current ParentScene object
        /// </summary>
        public AScene ParentScene
        {
            // Returns the stored reference only; it does not check whether the scene's lists still
            // contain this model.
            get
            {
                return oParentScene;
            }
            set
            {
                // Assigning the scene the model already has is a no-op: no list is touched and no
                // event fires.
                if (oParentScene != value)
                {
                    // Detach from the old scene first. The list used depends on Type, and a model
                    // whose Type is NotSpecified matches neither case, so no scene list changes
                    // for it.
                    if (oParentScene != null)
                    {
                        switch (Type)
                        {
                            case WeltaRiaEditor.EdmlModelTypes.Simple:
                                {
                                    // The cast requires the runtime class to be SimpleModel
                                    // whenever Type reports Simple. If it is not, the
                                    // InvalidCastException leaves oParentScene unchanged and no
                                    // event fires.
                                    if (oParentScene.Models.Contains((SimpleModel)this))
                                    {
                                        oParentScene.Models.Remove((SimpleModel)this);
                                    }
                                    break;
                                }

                            case WeltaRiaEditor.EdmlModelTypes.Complex:
                                {
                                    // Complex models live in the scene's separate ComplexModels
                                    // list, so the same model is never looked for in Models.
                                    if (oParentScene.ComplexModels.Contains((ComplexModel)this))
                                    {
                                        oParentScene.ComplexModels.Remove((ComplexModel)this);
                                    }
                                    break;
                                }
                        }
                    }
                    // Assigning null ends here after the detach step, leaving the model in no
                    // scene while the change events below still fire.
                    oParentScene = value;
                    if (oParentScene != null)
                    {
                        switch (Type)
                        {
                            case WeltaRiaEditor.EdmlModelTypes.Simple:
                                {
                                    // The Contains check prevents a second entry when the scene's
                                    // list already holds this model, for example after it was
                                    // added to the list directly.
                                    if (!oParentScene.Models.Contains((SimpleModel)this))
                                    {
                                        oParentScene.Models.Add((SimpleModel)this);
                                    }
                                    break;
                                }

                            case WeltaRiaEditor.EdmlModelTypes.Complex:
                                {
                                    if (!oParentScene.ComplexModels.Contains((ComplexModel)this))
                                    {
                                        oParentScene.ComplexModels.Add((ComplexModel)this);
                                    }
                                    break;
                                }
                        }
                    }
                    // Both notifications fire only after the old list has dropped the model and
                    // the new list has gained it.
                    OnParentSceneChanged();
                    OnPropertyChanged("ParentScene");
                }
            }
        }

        /// <summary>
        /// Backend ID of the current model. Set or Get.
        /// </summary>
        /// <remarks>You'll avoid to set or use this property because the backend automatically handle it.</remarks>
        public int BackendID
        {
            get
            {
                // Starts at -1 from the field initializer until a value is assigned; the value is
                // written to EDML as text.
                return iBackendID;
            }
            set
            {
                // Equal values are ignored, so re-assigning the same backend ID raises no
                // notification.
                if (iBackendID != value)
                {
                    iBackendID = value;
                    OnPropertyChanged("BackendID");
                }
            }
        }

        /// <summary>
        /// Model ID. Set or Get.
        /// </summary>
        public string ID
        {
            get
            {
                // The ID is used as the generated class name and as the key that GetInheritedModel
                // compares with another model's InheritedType.
                return sID;
            }
            set
            {
                // Unlike the other setters, ID raises the change notification even when the new
                // value equals the old one.
                sID = value;
                OnPropertyChanged("ID");
            }
        }

        /// <summary>
        /// List of current Properties exposed from this model. Get only.
        /// </summary>
        public List<AProperty> Properties
        {
            get
            {
                // The live list is returned, so items added or removed through it raise no events.
                // GenerateDeclaration and GenerateEDML both read it in this order.
                return oProperties;
            }
        }

        /// <summary>
        /// List of current internal components. Get only
        /// </summary>
        public List<AComponent> Components
        {
            get
            {
                // Live list; its order decides the order of the pre, add and post statement passes
                // in the generated Recalculate method.
                return oComponents;
            }
        }

        /// <summary>
        /// List of currently exposed anchor points. Get only.
        /// </summary>
        public List<AnchorConnectionPoint> AnchorPoints
        {
            get
            {
                // Live list; each anchor's ID becomes the name of a generated property that holds
                // the attached object and is referenced as this.ID in generated code.
                return oAnchorPoints;
            }
        }

        /// <summary>
        /// List of currently exposed connection points. Get only
        /// </summary>
        public List<AConnectionPoint> ConnectionPoints
        {
            get
            {
                // Live list; each point's ID is the key used in the generated ConnectionPoints and
                // BaseConnectionPoints collections.
                return oConnectionPoints;
            }
        }

        /// <summary>
        /// Type of model this one inherit from. Set or get
        /// </summary>
        public string InheritedType
        {
            get
            {
                // An empty string, the default, means no inheritance: GenerateDeclaration then
                // derives the class from AEDMLElement.
                return sInheritedType;
            }
            set
            {
                // On a real change, the specific InheritedTypeChanged event fires first and the
                // generic property notification follows.
                if (sInheritedType != value)
                {
                    sInheritedType = value;
                    OnInheritedTypeChanged();
                    OnPropertyChanged("InheritedType");
                }
            }
        }

        /// <summary>
        /// Signifies is this model is a family model. Set or get
        /// </summary>
        public bool FamilyModel
        {
            get
            {
                // When true, GenerateDeclaration marks the generated class abstract.
                return bFamilyModel;
            }
            set
            {
                if (bFamilyModel != value)
                {
                    // The field is updated before either event fires, so handlers read the new
                    // value.
                    bFamilyModel = value;
                    OnFamilyModelChanged();
                    OnPropertyChanged("FamilyModel");
                }
            }
        }

        /// <summary>
        /// Signifies target property for AutoCalculateShape script snippet generation. Set or get.
        /// </summary>
        public bool SetAutoCalculateShape
        {
            get
            {
                // Defaults to true. GenerateDeclaration always emits an AutoCalculateShape
                // assignment in the constructor, using true or false from this flag.
                return bSetAutoCalculateShape;
            }
            set
            {
                // Only a real change raises the notification; no dedicated event exists for this
                // flag.
                if (bSetAutoCalculateShape != value)
                {
                    bSetAutoCalculateShape = value;
                    OnPropertyChanged("SetAutoCalculateShape");
                }
            }
        }

        /// <summary>
        /// Signifies target property for CloseShape script snippet generation. Set or get
        /// </summary>
        public bool SetCloseShape
        {
            get
            {
                // Defaults to true. GenerateDeclaration emits a matching CloseShape assignment in
                // the generated constructor.
                return bSetCloseShape;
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

        /// <summary>
        /// What is the name of the default family type of this model. Set or get
        /// </summary>
        public string DefaultFamilyType
        {
            get
            {
                // Stored, copied and written to EDML; GenerateDeclaration does not read it.
                return sDefaultFamilyType;
            }
            set
            {
                // On a real change, DefaultFamilyTypeChanged fires before the generic property
                // notification.
                if (sDefaultFamilyType != value)
                {
                    sDefaultFamilyType = value;
                    OnDefaultFamilyTypeChanged();
                    OnPropertyChanged("DefaultFamilyType");
                }
            }
        }

        /// <summary>
        /// Converts EDML model into code snippet and compile it.
        /// </summary>
        /// <param name="SourceProvider">Source provider that defines target language of the compile operation</param>
        /// <param name="SourceParameters">Source parameters for the compile operation</param>
        /// <returns>True if compilation successful. False otherwise</returns>
        [Obsolete]
        public bool CompileDeclaration(CodeDomProvider SourceProvider, CompilerParameters SourceParameters)
        {
            // Passing null parameters sends GenerateDeclaration down the non-reduced path: the
            // base constructor gets no argument, and GetAllComponents and GetAllConnectionPoints
            // are emitted whenever their other conditions hold.
            return CompileDeclaration(SourceProvider, SourceParameters, null);
        }

        /// <summary>
        /// Converts EDML model into code snippet and compile it.
        /// </summary>
        /// <param name="SourceProvider">Source provider that defines target language of the compile operation</param>
        /// <param name="SourceParameters">Source parameters for the compile operation</param>
        /// <param name="ScriptGenerationParameters">Script generation parameters for the compile operation</param>
        /// <returns>True if compilation successful. False otherwise</returns>
        public bool CompileDeclaration(CodeDomProvider SourceProvider, CompilerParameters SourceParameters, ScriptGenerationParameters ScriptGenerationParameters)
        {
            bool oReturnValue = false;
            // Only the bare class is generated here, without the namespace and using directives
            // that GenerateStandaloneScript wraps around it.
            CodeTypeDeclaration oCodeDeclaration = GenerateDeclaration(ScriptGenerationParameters);
            if (oCodeDeclaration != null)
            {
                StringWriter oStringWriter = new StringWriter();
                CodeGeneratorOptions oGenerationOptions = new CodeGeneratorOptions();
                // C bracing style puts each brace on its own line in the generated source.
                oGenerationOptions.BracingStyle = "C";
                SourceProvider.GenerateCodeFromType(oCodeDeclaration, oStringWriter, oGenerationOptions);
                // Compiler messages are discarded; only whether any error exists decides the
                // result. Warnings do not count, because HasErrors ignores them.
                if (!SourceProvider.CompileAssemblyFromSource(SourceParameters, new string[] { oStringWriter.ToString() }).Errors.HasErrors)
                {
                    oReturnValue = true;
                }
            }
            return oReturnValue;
        }

        /// <summary>
        /// Generated standalone, compileable code based on this model
        /// </summary>
        /// <param name="SourceProvider">Source provider that defines target language of the compile operation</param>
        /// <returns>String with the script if successful. Empty string otherwise</returns>
        [Obsolete]
        public virtual string GenerateStandaloneScript(CodeDomProvider SourceProvider)
        {
            // Passes null script parameters, which selects the same non-reduced generation as the
            // other obsolete overloads.
            return GenerateStandaloneScript(SourceProvider, null);
        }

        /// <summary>
        /// Generated standalone, compileable code based on this model
        /// </summary>
        /// <param name="SourceProvider">Source provider that defines target language of the compile operation</param>
        /// <param name="ScriptGenerationParameters">Script generation parameters for the compile operation</param>
        /// <returns>String with the script if successful. Empty string otherwise</returns>
        public virtual string GenerateStandaloneScript(CodeDomProvider SourceProvider, ScriptGenerationParameters ScriptGenerationParameters)
        {

            // Builds a compile unit with one namespace, WeltaRia.PKLibrary, and a fixed set of
            // imports, then returns the generated text; nothing is compiled here.
            CodeCompileUnit oCompileUnit = new CodeCompileUnit();
            CodeNamespace oNamspace = new CodeNamespace("WeltaRia.PKLibrary");
            oNamspace.Imports.Add((new CodeNamespaceImport("System")));
            oNamspace.Imports.Add((new CodeNamespaceImport("System.Collections.Generic")));
            oNamspace.Imports.Add((new CodeNamespaceImport("System.ComponentModel")));
            oNamspace.Imports.Add((new CodeNamespaceImport("System.Data")));
            oNamspace.Imports.Add((new CodeNamespaceImport("System.Collections")));
            oNamspace.Imports.Add((new CodeNamespaceImport("WeltaRia.PKLibrary")));
            oNamspace.Imports.Add((new CodeNamespaceImport("Microsoft.VisualBasic")));
            oNamspace.Imports.Add((new CodeNamespaceImport("WeltaRia")));
            oNamspace.Imports.Add((new CodeNamespaceImport("ZALDETIA")));
            // The model's declaration is the only type added to the namespace, so the script holds
            // exactly one class.
            oNamspace.Types.Add((GenerateDeclaration(ScriptGenerationParameters)));
            oCompileUnit.Namespaces.Add(oNamspace);
            TextWriter oStringWriter = new StringWriter();
            CodeGeneratorOptions oGenerationOptions = new CodeGeneratorOptions();
            oGenerationOptions.BracingStyle = "C";
            // The whole compile unit, including the namespace and imports, is written to the
            // StringWriter, whose text is returned.
            SourceProvider.GenerateCodeFromCompileUnit(oCompileUnit, oStringWriter, oGenerationOptions);
            return oStringWriter.ToString();
        }

        /// <summary>
        /// Type of Model that this object is. Get Only.
        /// </summary>
        public virtual WeltaRiaEditor.EdmlModelTypes Type
        {
            get
            {
                // A model whose Type stays NotSpecified is written with Type="NotSpecified", which
                // GetFromEDML reads back as null. Such a model is also never placed in a scene
                // list by the ParentScene setter.
                return WeltaRiaEditor.EdmlModelTypes.NotSpecified;
            }
        }

        /// <summary>
        /// Retrieves specified property with the matching property name
        /// </summary>
        /// <param name="SourceID">The name of the property the caller wants to retrieve</param>
        /// <returns>Valid Property object. Nothing if not found</returns>
        public virtual AProperty GetProperty(string SourceID)
        {
            // Linear search with ordinal, case-sensitive string equality. When IDs are duplicated
            // the first match in list order wins, and null is returned when nothing matches.
            foreach (AProperty oProperty in oProperties)
            {
                if (oProperty.ID == SourceID)
                {
                    return oProperty;
                }
            }
            return null;
        }

        /// <summary>
        /// Retrives the entire list of connection points, including the ones on the base class 
        /// </summary>
        public AConnectionPoint[] GetAllConnectionPoints()
        {
            // Own points come first, then those of the base model, gathered recursively. For
            // example, if B inherits A, the array holds B's points followed by A's.
            List<AConnectionPoint> oReturnValue = new List<AConnectionPoint>();
            oReturnValue.AddRange(ConnectionPoints);
            // The recursion follows InheritedType links through the scene. The chain must end,
            // because a model whose InheritedType names itself or an earlier model would keep
            // recursing.
            AModel oInheritedModel = GetInheritedModel();
            if (oInheritedModel != null)
            {
                oReturnValue.AddRange(oInheritedModel.GetAllConnectionPoints());
            }
            return oReturnValue.ToArray();
        }

        /// <summary>
        /// Refreshes GetRequestedVirtualValue delegate
        /// </summary>
        private void RefreshGetRequestedVirtualValueDelegate()
        {
            // Collects each property's GetRequestedVirtualValue delegate in property order,
            // including null entries.
            List<AProperty.GetRequestedVirtualValueDelegate> oDelegateList = new List<AProperty.GetRequestedVirtualValueDelegate>();
            foreach (AProperty oProperty in Properties)
            {
                oDelegateList.Add(oProperty.GetRequestedVirtualValue);
            }
            // Delegate.Combine skips null entries and returns null for an empty array, so the
            // field becomes null when no property supplies a delegate. Invoking a combined
            // delegate returns the result of the last delegate in the list.
            GetRequestedVirtualValue = (AProperty.GetRequestedVirtualValueDelegate)Delegate.Combine(oDelegateList.ToArray());
        }

        /// <summary>
        /// Gets base model for this model, if any.
        /// </summary>
        private AModel GetInheritedModel()
        {
            // Without a parent scene there is no base model. Only the scene's Models list is
            // searched, so a model held in ComplexModels is never found here.
            if (ParentScene != null)
            {
                foreach (AModel oModel in ParentScene.Models)
                {
                    // The first model whose ID equals InheritedType wins. An empty InheritedType
                    // matches any model whose ID is also empty.
                    if (oModel.ID == InheritedType)
                    {
                        return oModel;
                    }
                }
            }
            return null;
        }

        #region Event Wrappers
        /// <summary>
        /// Sends an event to its listeners, if any, that model data has been updated
        /// </summary>
        protected virtual void OnModelUpdated()
        {
            // The null check skips raising the event when no handler is attached; every wrapper
            // below follows the same pattern with an empty EventArgs.
            if (ModelUpdated != null)
            {
                ModelUpdated(this, new EventArgs());
            }
        }

        /// <summary>
        /// Sends an event to its listeners, if any, that the parent scene has changed
        /// </summary>
        protected virtual void OnParentSceneChanged()
        {
            if (ParentSceneChanged != null)
            {
                // Called by the ParentScene setter only after both scene lists have been updated.
                ParentSceneChanged(this, new EventArgs());
            }
        }

        /// <summary>
        /// Sends an event to its listeners, if any, that a new InheritedType has been set
        /// </summary>
        protected virtual void OnInheritedTypeChanged()
        {
            if (InheritedTypeChanged != null)
            {
                // Called only from the InheritedType setter, and only when the value actually
                // changed.
                InheritedTypeChanged(this, new EventArgs());
            }
        }

        /// <summary>
        /// Sends an event to its listeners, if any, that the model has been set as family model or not
        /// </summary>
        protected virtual void OnFamilyModelChanged()
        {
            if (FamilyModelChanged != null)
            {
                FamilyModelChanged(this, new EventArgs());
            }
        }

        /// <summary>
        /// Sends an event to its listeners, if any, that a new DefaultFamilyType has been set
        /// </summary>
        protected virtual void OnDefaultFamilyTypeChanged()
        {
            if (DefaultFamilyTypeChanged != null)
            {
                DefaultFamilyTypeChanged(this, new EventArgs());
            }
        }

        #endregion


        public override EDMLElementTypes EDMLElementType
        {
            get
            {
                // Reports Model whatever the concrete subclass is; the Type property tells Simple
                // and Complex apart.
                return EDMLElementTypes.Model;
            }
        }

        /// <summary>
        /// Copies current object into another based on a reference
        /// </summary>
        /// <param name="SourceObject">One object being copied into another</param>
        public override void Copy(object SourceObject)
        {
            // The lists are cleared and refilled rather than replaced, so list references obtained
            // earlier from this model stay valid.
            base.Copy(SourceObject);
            AModel oSourceModel = (AModel)SourceObject;
            Properties.Clear();
            foreach (AProperty oLoopVariable in oSourceModel.Properties)
            {
                // Shallow copy: the list entries are the same objects as the source's, so editing
                // a property through either model changes both.
                Properties.Add(oLoopVariable);
            }
            Components.Clear();
            foreach (AComponent oLoopVariable in oSourceModel.Components)
            {
                Components.Add(oLoopVariable);
            }
            AnchorPoints.Clear();
            foreach (AnchorConnectionPoint oLoopVariable in oSourceModel.AnchorPoints)
            {
                AnchorPoints.Add(oLoopVariable);
            }
            ConnectionPoints.Clear();
            foreach (AConnectionPoint oLoopVariable in oSourceModel.ConnectionPoints)
            {
                ConnectionPoints.Add(oLoopVariable);
            }

            // Fields are assigned directly, bypassing the setters, so no change events fire. The
            // model is also not added to the scene's lists, even though oParentScene now points at
            // the source's scene.
            iBackendID = oSourceModel.iBackendID;
            sID = oSourceModel.sID;
            sInheritedType = oSourceModel.sInheritedType;
            bFamilyModel = oSourceModel.bFamilyModel;
            sDefaultFamilyType = oSourceModel.sDefaultFamilyType;
            oParentScene = oSourceModel.oParentScene;
        }

        /// <summary>
        /// Performs a deep copy into another object, including complex and list elements
        /// </summary>
        /// <param name="SourceObject">One object being copied into another</param>
        public override void DeepCopy(object SourceObject)
        {
            // Same structure as Copy, but each list entry is replaced by its own DeepClone, so
            // later edits to one model's items do not reach the other.
            base.DeepCopy(SourceObject);
            AModel oSourceModel = (AModel)SourceObject;
            Properties.Clear();
            foreach (AProperty oLoopVariable in oSourceModel.Properties)
            {
                // The cast requires DeepClone to return an object of the same family; a clone of
                // another type would throw InvalidCastException partway through, after the earlier
                // lists were already refilled.
                Properties.Add((AProperty)oLoopVariable.DeepClone());
            }
            Components.Clear();
            foreach (AComponent oLoopVariable in oSourceModel.Components)
            {
                Components.Add((AComponent)oLoopVariable.DeepClone());
            }
            AnchorPoints.Clear();
            foreach (AnchorConnectionPoint oLoopVariable in oSourceModel.AnchorPoints)
            {
                AnchorPoints.Add((AnchorConnectionPoint)oLoopVariable.DeepClone());
            }
            ConnectionPoints.Clear();
            foreach (AConnectionPoint oLoopVariable in oSourceModel.ConnectionPoints)
            {
                ConnectionPoints.Add((AConnectionPoint)oLoopVariable.DeepClone());
            }

            iBackendID = oSourceModel.iBackendID;
            sID = oSourceModel.sID;
            sInheritedType = oSourceModel.sInheritedType;
            bFamilyModel = oSourceModel.bFamilyModel;
            sDefaultFamilyType = oSourceModel.sDefaultFamilyType;
            // The scene reference is shared, not cloned. Because the field is set directly, the
            // copy is not added to that scene's lists.
            oParentScene = oSourceModel.oParentScene;
        }

        /// <summary>
        /// Loads object based on the supplied XML element
        /// </summary>
        /// <param name="SourceNode">Valid XML element for this object</param>
        public override void LoadFromEDML(XmlElement SourceNode)
        {
            // Ensure the base class loads their data first.
            if (SourceNode.ParentNode != null && SourceNode.ParentNode.NodeType == XmlNodeType.Element)
            {
                // The base loader receives the parent element, which for input coming from
                // GetFromEDML is the Model element itself. It is skipped for a detached node or
                // when the parent is the document node.
                base.LoadFromEDML((XmlElement)SourceNode.ParentNode);
            }

            // Everything below runs only when the node passed in is itself named Model; otherwise
            // only the base load above takes place.
            if (SourceNode.Name == EDMLRootNodeName)
            {
                // Each recognised attribute goes through its property setter, so change events
                // fire during loading. Other attribute names, such as Type and BackendID, are
                // ignored.
                foreach (XmlAttribute oAttribute in SourceNode.Attributes)
                {
                    switch (oAttribute.Name)
                    {
                        case "ID":
                            {
                                ID = oAttribute.Value;
                                break;
                            }

                        case "InheritedType":
                            {
                                InheritedType = oAttribute.Value;
                                break;
                            }

                        case "FamilyModel":
                            {
                                // bool.Parse accepts True or False in any letter case, which
                                // matches the text GenerateEDML writes. Any other text throws
                                // FormatException, which GetFromEDML wraps.
                                FamilyModel = bool.Parse(oAttribute.Value);
                                break;
                            }

                        case "DefaultFamilyType":
                            {
                                DefaultFamilyType = oAttribute.Value;
                                break;
                            }

                        case "SetAutoCalculateShape":
                            {
                                SetAutoCalculateShape = bool.Parse(oAttribute.Value);
                                break;
                            }

                        case "SetCloseShape":
                            {
                                SetCloseShape = bool.Parse(oAttribute.Value);
                                break;
                            }
                    }
                }
                // The foreach casts every child to XmlElement, so a comment or other non-element
                // child throws InvalidCastException. Unknown element names are skipped.
                foreach (XmlElement oElement in SourceNode.ChildNodes)
                {
                    switch (oElement.Name)
                    {
                        case "Properties":
                            {
                                // Each section clears its list before filling it, so a repeated
                                // section replaces the earlier one. Entries for which GetFromEDML
                                // returns null are dropped.
                                Properties.Clear();
                                foreach (XmlElement oPropertyNode in oElement.ChildNodes)
                                {
                                    AProperty oNewProperty = AProperty.GetFromEDML(oPropertyNode);
                                    if (oNewProperty != null)
                                    {
                                        Properties.Add(oNewProperty);
                                    }
                                }
                                break;
                            }

                        case "Components":
                            {
                                Components.Clear();
                                foreach (XmlElement oComponentNode in oElement.ChildNodes)
                                {
                                    // Component entries follow the same rule: the section replaces
                                    // the list, and null results are skipped.
                                    AComponent oNewComponent = AComponent.GetFromEDML(oComponentNode);
                                    if (oNewComponent != null)
                                    {
                                        Components.Add(oNewComponent);
                                    }
                                }
                                break;
                            }

                        case "AnchorPoints":
                            {
                                AnchorPoints.Clear();
                                foreach (XmlElement oAnchorNode in oElement.ChildNodes)
                                {
                                    // As with the other lists, a null result is skipped; the
                                    // cast throws if the connection point read is not an anchor.
                                    AnchorConnectionPoint oNewAnchor = (AnchorConnectionPoint)AConnectionPoint.GetFromEDML(oAnchorNode);
                                    if (oNewAnchor != null)
                                    {
                                        AnchorPoints.Add(oNewAnchor);
                                    }
                                }
                                break;
                            }

                        case "ConnectionPoints":
                            {
                                ConnectionPoints.Clear();
                                foreach (XmlElement oPointNode in oElement.ChildNodes)
                                {
                                    // Plain connection points are read without a cast, so any
                                    // connection point type returned by GetFromEDML is kept.
                                    AConnectionPoint oNewPoint = AConnectionPoint.GetFromEDML(oPointNode);
                                    if (oNewPoint != null)
                                    {
                                        ConnectionPoints.Add(oNewPoint);
                                    }
                                }
                                break;
                            }
                    }
                }
            }
        }

        /// <summary>
        /// Generates the XML Element that represents the current object
        /// </summary>
        /// <param name="ParentDocument">Source document to be used to create and embed the resulting XML element</param>
        /// <param name="ParentNode">Source parent node where the resulting XML element will most likely be embedded into</param>
        /// <returns>
        /// XML element that matches the current object
        /// </returns>
        public override XmlElement GenerateEDML(XmlDocument ParentDocument, XmlNode ParentNode)
        {
            // All attributes are always written, including empty strings. The loader reads back
            // ID, InheritedType, FamilyModel, DefaultFamilyType and both shape flags, but not
            // BackendID.
            XmlElement oReturnValue = ParentDocument.CreateElement(EDMLRootNodeName);
            oReturnValue.SetAttribute("BackendID", BackendID.ToString());
            oReturnValue.SetAttribute("ID", ID);
            // The enum name written here is what GetFromEDML parses to choose the concrete class.
            oReturnValue.SetAttribute("Type", Type.ToString());
            oReturnValue.SetAttribute("InheritedType", InheritedType);
            // bool.ToString writes True or False, which bool.Parse in LoadFromEDML accepts.
            oReturnValue.SetAttribute("FamilyModel", FamilyModel.ToString());
            oReturnValue.SetAttribute("DefaultFamilyType", DefaultFamilyType);
            oReturnValue.SetAttribute("SetAutoCalculateShape", SetAutoCalculateShape.ToString());
            oReturnValue.SetAttribute("SetCloseShape", SetCloseShape.ToString());

            // A section is written only for a non-empty list, so an empty list produces no
            // Properties element at all.
            if (Properties.Count > 0)
            {
                oReturnValue.AppendChild(ParentDocument.CreateElement("Properties"));
                foreach (AProperty oProperty in Properties)
                {
                    // LastChild is the section element appended just above, because each section
                    // is appended right before its items are added. Inserting another child
                    // between those two steps would send the items to the wrong parent.
                    oReturnValue.LastChild.AppendChild(oProperty.GenerateEDML(ParentDocument, oReturnValue.LastChild));
                }
            }

            if (Components.Count > 0)
            {
                oReturnValue.AppendChild(ParentDocument.CreateElement("Components"));
                foreach (AComponent oComponent in Components)
                {
                    // Components, anchors and connection points follow the same append-then-fill
                    // order, each into its own section.
                    oReturnValue.LastChild.AppendChild(oComponent.GenerateEDML(ParentDocument, oReturnValue.LastChild));
                }
            }

            if (AnchorPoints.Count > 0)
            {
                oReturnValue.AppendChild(ParentDocument.CreateElement("AnchorPoints"));
                foreach (AnchorConnectionPoint oAnchor in AnchorPoints)
                {
                    oReturnValue.LastChild.AppendChild(oAnchor.GenerateEDML(ParentDocument, oReturnValue.LastChild));
                }
            }

            if (ConnectionPoints.Count > 0)
            {
                oReturnValue.AppendChild(ParentDocument.CreateElement("ConnectionPoints"));
                foreach (AConnectionPoint oPoint in ConnectionPoints)
                {
                    oReturnValue.LastChild.AppendChild(oPoint.GenerateEDML(ParentDocument, oReturnValue.LastChild));
                }
            }
            return oReturnValue;
        }

        /// <summary>
        /// Generates the code type declaration that represents the current object
        /// </summary>
        /// <returns>CodeTypeDeclaration object representing current object</returns>
        [Obsolete]
        public virtual CodeTypeDeclaration GenerateDeclaration()
        {
            return GenerateDeclaration(null);
        }

        /// <summary>
        /// Generates the code type declaration that represents the current object
        /// </summary>
        /// <param name="ScriptGenerationParameters">Script generation parameters for the compile operation</param>
        /// <returns>CodeTypeDeclaration object representing current object</returns>
        public virtual CodeTypeDeclaration GenerateDeclaration(ScriptGenerationParameters ScriptGenerationParameters)
        {
            // Builds the class in a fixed order: the base type, the constructor, property and
            // anchor members, then Recalculate and the optional overrides.
            CodeTypeDeclaration oReturnValue = new CodeTypeDeclaration();


            oReturnValue.IsClass = true;
            // The model ID is used as the class name as it stands, so it must be a valid
            // identifier in the target language.
            oReturnValue.Name = ID;
            if (FamilyModel == true)
            {
                // Assigning Attributes replaces the whole value with Abstract rather than adding a
                // flag.
                oReturnValue.Attributes = System.CodeDom.MemberAttributes.Abstract;
            }

            // A name that CoreRoutines can resolve to a loaded Type becomes a typed base
            // reference. Otherwise the name is emitted as text and must resolve when the code is
            // compiled. With no InheritedType, the class derives from AEDMLElement.
            if (InheritedType.Length > 0)
            {
                Type oInheritedType = CoreRoutines.GetTypeFromName(InheritedType);
                if (oInheritedType != null)
                {
                    oReturnValue.BaseTypes.Add(oInheritedType);
                }
                else
                {
                    oReturnValue.BaseTypes.Add(InheritedType);
                }
            }
            else
            {
                oReturnValue.BaseTypes.Add("AEDMLElement");
            }
            CodeConstructor oConstructor = new CodeConstructor();
            oConstructor.Attributes = System.CodeDom.MemberAttributes.Public;

            // A true base constructor argument is passed only for a model with no InheritedType,
            // and only when parameters are supplied with reduction enabled. With null parameters,
            // the base constructor gets no arguments.
            if (string.IsNullOrEmpty(InheritedType) && ScriptGenerationParameters != null && ScriptGenerationParameters.ValidVersionForEDMLScriptReduction)
            {
                oConstructor.BaseConstructorArgs.Add(new CodePrimitiveExpression(true));
            }

            foreach (AProperty oProperty in Properties)
            {
                // Only standard properties that have a DefaultValue get initialisation, emitted as
                // pre statements, then an assignment to the field named by the property ID, then
                // post statements.
                if (oProperty.Type == PropertyTypes.StandardProperty)
                {
                    // The as cast yields null if the object is not a StandardProperty, so the Type
                    // check above must agree with the runtime class before DefaultValue is read.
                    StandardProperty oStandardProperty = (oProperty as StandardProperty);
                    if (oStandardProperty.DefaultValue != null)
                    {
                        oConstructor.Statements.AddRange(oStandardProperty.GenerateFieldMemeberPreStatements());
                        oConstructor.Statements.Add(new CodeAssignStatement(new CodeFieldReferenceExpression(new CodeThisReferenceExpression(), oStandardProperty.ID), oStandardProperty.DefaultValue.GenerateExpression()));
                        oConstructor.Statements.AddRange(oStandardProperty.GenerateFieldMemeberPostStatements());
                    }
                }
            }

            // Each connection point is added twice, to ConnectionPoints and to
            // BaseConnectionPoints. Each call gets its own GeneratePointCreationExpression result,
            // all inside one pair of pre and post statements.
            foreach (AConnectionPoint oPoint in ConnectionPoints)
            {
                oConstructor.Statements.AddRange(oPoint.Point.GeneratePreStatements());
                oConstructor.Statements.Add(new CodeMethodInvokeExpression(new CodePropertyReferenceExpression(new CodeThisReferenceExpression(), "ConnectionPoints"), "Add", new CodeExpression[] {new CodePrimitiveExpression(oPoint.ID),
            oPoint.Point.GeneratePointCreationExpression()}));
                oConstructor.Statements.Add(new CodeMethodInvokeExpression(new CodePropertyReferenceExpression(new CodeThisReferenceExpression(), "BaseConnectionPoints"), "Add", new CodeExpression[] {new CodePrimitiveExpression(oPoint.ID),
            oPoint.Point.GeneratePointCreationExpression()}));
                oConstructor.Statements.AddRange(oPoint.Point.GeneratePostStatements());
            }

            // AutoCalculateShape is always assigned, either true or false. Since the generated
            // constructor runs after the base constructor, this value replaces whatever the base
            // class set.
            if (SetAutoCalculateShape == true)
            {
                oConstructor.Statements.Add(new CodeAssignStatement(new CodePropertyReferenceExpression(new CodeThisReferenceExpression(), "AutoCalculateShape"), new CodePrimitiveExpression(true)));
            }
            else
            {
                oConstructor.Statements.Add(new CodeAssignStatement(new CodePropertyReferenceExpression(new CodeThisReferenceExpression(), "AutoCalculateShape"), new CodePrimitiveExpression(false)));
            }
            // CloseShape is emitted the same way, with both branches differing only in the literal
            // value.
            if (SetCloseShape == true)
            {
                oConstructor.Statements.Add(new CodeAssignStatement(new CodePropertyReferenceExpression(new CodeThisReferenceExpression(), "CloseShape"), new CodePrimitiveExpression(true)));
            }
            else
            {
                oConstructor.Statements.Add(new CodeAssignStatement(new CodePropertyReferenceExpression(new CodeThisReferenceExpression(), "CloseShape"), new CodePrimitiveExpression(false)));
            }

            // The constructor is added before any other member, so it comes first in the generated
            // source.
            oReturnValue.Members.Add(oConstructor);

            // Members are emitted in property order, each property before its field; a null result
            // from either generator is skipped.
            foreach (AProperty oProperty in Properties)
            {
                CodeMemberProperty oNewProperty = oProperty.GeneratePropertyMember();
                CodeMemberField oNewField = oProperty.GenerateFieldMemeber();
                if (oNewProperty != null)
                {
                    oReturnValue.Members.Add(oNewProperty);
                }
                if (oNewField != null)
                {
                    oReturnValue.Members.Add(oNewField);
                }
            }

            // Anchor members are emitted like property members. The property is named by the
            // anchor ID, which the later statements reference as this.ID.
            foreach (AnchorConnectionPoint oAnchorPoint in AnchorPoints)
            {
                CodeMemberProperty oNewProperty = oAnchorPoint.GeneratePropertyMember();
                CodeMemberField oNewField = oAnchorPoint.GenerateFieldMemeber();
                if (oNewProperty != null)
                {
                    oReturnValue.Members.Add(oNewProperty);
                }
                if (oNewField != null)
                {
                    oReturnValue.Members.Add(oNewField);
                }
            }

            // Statements are appended to the method skeleton from CoreRoutines in the order they
            // are added below.
            CodeMemberMethod oRecalculateMethod = CoreRoutines.GenerateRecalculateMethod();

            // Components are handled in three passes: all pre statements, then all add statements,
            // then all post statements. With components A and B the order is A-pre, B-pre, A-add,
            // B-add, A-post, B-post, so every pre statement runs before any add statement.
            foreach (AComponent oComponent in Components)
            {
                foreach (CodeStatement oStatement in oComponent.GeneratePreStatements())
                {
                    oRecalculateMethod.Statements.Add(oStatement);
                }
            }
            foreach (AComponent oComponent in Components)
            {
                // The script parameters are passed on, so each component can choose reduced or
                // full add statements.
                oRecalculateMethod.Statements.AddRange(oComponent.GenerateAddComponentStatements(ScriptGenerationParameters));
            }
            foreach (AComponent oComponent in Components)
            {
                foreach (CodeStatement oStatement in oComponent.GeneratePostStatements())
                {
                    oRecalculateMethod.Statements.Add(oStatement);
                }



            }

            // Connection points are reassigned through the indexer by ID, replacing the entries
            // the constructor added; each collection again gets its own new point object.
            foreach (AConnectionPoint oPoint in ConnectionPoints)
            {
                oRecalculateMethod.Statements.AddRange(oPoint.Point.GeneratePreStatements());
                oRecalculateMethod.Statements.Add(new CodeAssignStatement(new CodeArrayIndexerExpression(new CodePropertyReferenceExpression(new CodeThisReferenceExpression(), "ConnectionPoints"), new CodeExpression[] { new CodePrimitiveExpression(oPoint.ID) }), oPoint.Point.GeneratePointCreationExpression()));
                oRecalculateMethod.Statements.Add(new CodeAssignStatement(new CodeArrayIndexerExpression(new CodePropertyReferenceExpression(new CodeThisReferenceExpression(), "BaseConnectionPoints"), new CodeExpression[] { new CodePrimitiveExpression(oPoint.ID) }), oPoint.Point.GeneratePointCreationExpression()));
                oRecalculateMethod.Statements.AddRange(oPoint.Point.GeneratePostStatements());
            }




            // For each anchor, the attached object held in the property named by the anchor ID is
            // recalculated first, but only when it is not null.
            foreach (AnchorConnectionPoint oPoint in AnchorPoints)
            {
                oRecalculateMethod.Statements.Add(new CodeConditionStatement(new CodeBinaryOperatorExpression(new CodePropertyReferenceExpression(new CodeThisReferenceExpression(), oPoint.ID), CodeBinaryOperatorType.IdentityInequality, new CodePrimitiveExpression()), new CodeStatement[] {new CodeExpressionStatement(new CodeMethodInvokeExpression(new CodePropertyReferenceExpression(new CodeThisReferenceExpression(), oPoint.ID), "Recalculate", new CodeExpression[] {}))}));

                // If an object is attached, its components are moved so that its connection point
                // named ConnectionPointID lands on the anchor position. For example, an anchor at
                // (10,5) and an attached point at (3,2) give fSX - fEX = 7 and fSY - fEY = 3, so
                // the matrix translates by (7,3).
                CodeConditionStatement oSourceMovementReaction = new CodeConditionStatement(new CodeBinaryOperatorExpression(new CodePropertyReferenceExpression(new CodeThisReferenceExpression(), oPoint.ID), CodeBinaryOperatorType.IdentityInequality, new CodePrimitiveExpression()), new CodeStatement[] {});
                oSourceMovementReaction.TrueStatements.AddRange(oPoint.Point.GeneratePreStatements());
                // The anchor position comes from the anchor's own X and Y expressions, with its
                // pre and post statements placed around those reads.
                oSourceMovementReaction.TrueStatements.Add(new CodeVariableDeclarationStatement(typeof(float), "fSX", oPoint.Point.X.GenerateExpression()));
                oSourceMovementReaction.TrueStatements.Add(new CodeVariableDeclarationStatement(typeof(float), "fEX", new CodePropertyReferenceExpression(new CodePropertyReferenceExpression(new CodePropertyReferenceExpression(new CodeThisReferenceExpression(), oPoint.ID), oPoint.ConnectionPointID), "X")));
                oSourceMovementReaction.TrueStatements.Add(new CodeVariableDeclarationStatement(typeof(float), "fSY", oPoint.Point.Y.GenerateExpression()));
                oSourceMovementReaction.TrueStatements.Add(new CodeVariableDeclarationStatement(typeof(float), "fEY", new CodePropertyReferenceExpression(new CodePropertyReferenceExpression(new CodePropertyReferenceExpression(new CodeThisReferenceExpression(), oPoint.ID), oPoint.ConnectionPointID), "Y")));
                oSourceMovementReaction.TrueStatements.AddRange(oPoint.Point.GeneratePostStatements());
                // The matrix starts as identity, so after Translate it holds only the offset
                // between the two points.
                oSourceMovementReaction.TrueStatements.Add(new CodeVariableDeclarationStatement(typeof(Matrix), "oConversionMatrix", new CodeObjectCreateExpression(typeof(Matrix))));
                oSourceMovementReaction.TrueStatements.Add(new CodeMethodInvokeExpression(new CodeArgumentReferenceExpression("oConversionMatrix"), "Translate", new CodeExpression[] {new CodeSnippetExpression("fSX - fEX"), new CodeSnippetExpression("fSY - fEY")}));

                // The transformed copies are collected into oNewComponents first, and only then is
                // Components cleared and refilled; clearing earlier would lose the components
                // being read. The loops are emitted as for statements with empty initializer and
                // increment, so they run while MoveNext returns true.
                oSourceMovementReaction.TrueStatements.Add(new CodeVariableDeclarationStatement(typeof(IEnumerator<IComponent>), "oComponentEnumerator", new CodeMethodInvokeExpression(new CodePropertyReferenceExpression(new CodePropertyReferenceExpression(new CodeThisReferenceExpression(), oPoint.ID), "Components"), "GetEnumerator", new CodeExpression[] { })));
                CodeIterationStatement oPointEnumeratorLoop = new CodeIterationStatement(new CodeSnippetStatement(""), new CodeMethodInvokeExpression(new CodeVariableReferenceExpression("oComponentEnumerator"), "MoveNext", new CodeExpression[] { }), new CodeSnippetStatement(""), new CodeStatement[] { });
                oSourceMovementReaction.TrueStatements.Add(new CodeVariableDeclarationStatement(typeof(List<IComponent>), "oNewComponents", new CodeObjectCreateExpression(typeof(List<IComponent>))));
                oPointEnumeratorLoop.Statements.Add(new CodeExpressionStatement(new CodeMethodInvokeExpression(new CodeArgumentReferenceExpression("oNewComponents"), "Add", new CodeExpression[] { new CodeMethodInvokeExpression(new CodePropertyReferenceExpression(new CodeVariableReferenceExpression("oComponentEnumerator"), "Current"), "GetTransformedComponent", new CodeExpression[] { new CodeArgumentReferenceExpression("oConversionMatrix") }) })));
                oSourceMovementReaction.TrueStatements.Add(oPointEnumeratorLoop);
                // The attached object's list is cleared only after the enumerator over it has
                // finished, which avoids changing the list while it is being enumerated.
                oSourceMovementReaction.TrueStatements.Add( new CodeMethodInvokeExpression(new CodePropertyReferenceExpression(new CodePropertyReferenceExpression(new CodeThisReferenceExpression(), oPoint.ID), "Components"), "Clear", new CodeExpression[] { }));
                oSourceMovementReaction.TrueStatements.Add(new CodeVariableDeclarationStatement(typeof(IEnumerator<IComponent>), "oNewComponentEnumerator", new CodeMethodInvokeExpression(new CodeVariableReferenceExpression("oNewComponents"), "GetEnumerator", new CodeExpression[] { })));
                CodeIterationStatement oPointNewEnumeratorLoop = new CodeIterationStatement(new CodeSnippetStatement(""), new CodeMethodInvokeExpression(new CodeVariableReferenceExpression("oNewComponentEnumerator"), "MoveNext", new CodeExpression[] { }), new CodeSnippetStatement(""), new CodeStatement[] { });
                oPointNewEnumeratorLoop.Statements.Add(new CodeMethodInvokeExpression(new CodePropertyReferenceExpression(new CodePropertyReferenceExpression(new CodeThisReferenceExpression(), oPoint.ID), "Components"), "Add", new CodeExpression[] { new CodePropertyReferenceExpression(new CodeVariableReferenceExpression("oNewComponentEnumerator"), "Current") }));
                oSourceMovementReaction.TrueStatements.Add(oPointNewEnumeratorLoop);

                oRecalculateMethod.Statements.Add(oSourceMovementReaction);
            }

            // After all anchors are handled, properties are refreshed from the components and
            // OnRecalculated is called with RecalculationSource, LastRecalculationSource and
            // RecalculationDirection by name. The method from GenerateRecalculateMethod must
            // therefore declare parameters with those names.
            oRecalculateMethod.Statements.Add(new CodeMethodInvokeExpression(new CodeThisReferenceExpression(), "RecalcuatePropertiesFromComponents", new CodeExpression[] { }));
            oRecalculateMethod.Statements.Add(new CodeMethodInvokeExpression(new CodeThisReferenceExpression(), "OnRecalculated", new CodeExpression[] { new CodeArgumentReferenceExpression("RecalculationSource"), new CodeArgumentReferenceExpression("LastRecalculationSource"), new CodeArgumentReferenceExpression("RecalculationDirection") }));

            oReturnValue.Members.Add(oRecalculateMethod);

            // DrawMeLayers is overridden only when anchors exist. It returns the base layers
            // followed by each attached object's layers, in anchor order, skipping empty anchors.
            if (AnchorPoints.Count > 0)
            {
                CodeMemberMethod oDrawMeLayersMethod = CoreRoutines.GenerateDrawMeLayersMethod();

                oDrawMeLayersMethod.Statements.Add(new CodeVariableDeclarationStatement("ArrayList", "ReturnValue", new CodeObjectCreateExpression("ArrayList", new CodeExpression[] { })));
                // The oALLayers argument is referenced by name, so the skeleton from
                // GenerateDrawMeLayersMethod must declare a parameter with that name.
                oDrawMeLayersMethod.Statements.Add(new CodeMethodInvokeExpression(new CodeArgumentReferenceExpression("ReturnValue"), "AddRange", new CodeExpression[] { new CodeMethodInvokeExpression(new CodeBaseReferenceExpression(), "DrawMeLayers", new CodeExpression[] { new CodeArgumentReferenceExpression("oALLayers")}) }));
                foreach (AnchorConnectionPoint oAnchorPoint in AnchorPoints)
                {
                    oDrawMeLayersMethod.Statements.Add(new CodeConditionStatement(new CodeBinaryOperatorExpression(new CodePropertyReferenceExpression(new CodeThisReferenceExpression(), oAnchorPoint.ID), CodeBinaryOperatorType.IdentityInequality, new CodePrimitiveExpression()), new CodeStatement[] {new CodeExpressionStatement(new CodeMethodInvokeExpression(new CodeArgumentReferenceExpression("ReturnValue"), "AddRange", new CodeExpression[] { new CodeMethodInvokeExpression(new CodePropertyReferenceExpression(new CodeThisReferenceExpression(), oAnchorPoint.ID), "DrawMeLayers", new CodeExpression[] { new CodeArgumentReferenceExpression("oALLayers") }) }))}));
                }

                oDrawMeLayersMethod.Statements.Add(new CodeMethodReturnStatement(new CodeArgumentReferenceExpression("ReturnValue")));

                oReturnValue.Members.Add(oDrawMeLayersMethod);
            }


            // The property name, set and get overrides are emitted only for a model with at least
            // one property.
            if (Properties.Count > 0)
            {

                CodeMemberMethod oGetAllEDMLPropertyNamesMethod = CoreRoutines.GenerateGetAllEDMLPropertyNamesMethod();
                if (oGetAllEDMLPropertyNamesMethod != null)
                {
                    List<CodeExpression> PropertyList = new List<CodeExpression>();
                    foreach (AProperty oProperty in Properties)
                    {
                        // The returned array lists property IDs in list order, duplicates
                        // included.
                        PropertyList.Add(new CodePrimitiveExpression((oProperty.ID)));
                    }
                    oGetAllEDMLPropertyNamesMethod.Statements.Add(new CodeMethodReturnStatement(new CodeArrayCreateExpression(new CodeTypeReference(typeof(string)), PropertyList.ToArray())));
                    oReturnValue.Members.Add(oGetAllEDMLPropertyNamesMethod);
                }

                // The generators receive a snapshot array of Properties, so the generated set and
                // get bodies cover exactly the properties present at this moment.
                CodeMemberMethod oSetPropertyValueMethod = CoreRoutines.GenerateSetPropertyValueMethod(Properties.ToArray());
                if (oSetPropertyValueMethod != null)
                {
                    oReturnValue.Members.Add(oSetPropertyValueMethod);
                }

                CodeMemberMethod oGetPropertyValueMethod = CoreRoutines.GenerateGetPropertyValueMethod(Properties.ToArray());
                if (oGetPropertyValueMethod != null)
                {
                    oReturnValue.Members.Add(oGetPropertyValueMethod);
                }
            }


            // GetAllComponents is emitted unless reduction is enabled and the model has no
            // anchors. For example, enabled parameters with zero anchors omit it, while null
            // parameters always emit it.
            if (AnchorPoints.Count > 0 || ScriptGenerationParameters == null || !ScriptGenerationParameters.ValidVersionForEDMLScriptReduction)
            {
                CodeMemberMethod oGetAllComponentsMethod = CoreRoutines.GenerateGetAllComponentsMethod();
                if (oGetAllComponentsMethod != null)
                {
                    oGetAllComponentsMethod.Statements.Add(new CodeVariableDeclarationStatement(typeof(List<IComponent>), "ReturnValue", new CodeObjectCreateExpression(typeof(List<IComponent>))));
                    oGetAllComponentsMethod.Statements.Add(new CodeVariableDeclarationStatement(typeof(IEnumerator<IComponent>), "oComponentEnumerator", new CodeMethodInvokeExpression(new CodePropertyReferenceExpression(new CodeThisReferenceExpression(), "Components"), "GetEnumerator", new CodeExpression[] { })));
                    CodeIterationStatement oPointEnumeratorLoop = new CodeIterationStatement(new CodeSnippetStatement(""), new CodeMethodInvokeExpression(new CodeVariableReferenceExpression("oComponentEnumerator"), "MoveNext", new CodeExpression[] { }), new CodeSnippetStatement(""), new CodeStatement[] { });
                    // Own components are returned as copies transformed by the SourceMatrix
                    // argument, which the skeleton must declare under that name.
                    oPointEnumeratorLoop.Statements.Add(new CodeExpressionStatement(new CodeMethodInvokeExpression(new CodeArgumentReferenceExpression("ReturnValue"), "Add", new CodeExpression[] { new CodeMethodInvokeExpression(new CodePropertyReferenceExpression(new CodeVariableReferenceExpression("oComponentEnumerator"), "Current"), "GetTransformedComponent", new CodeExpression[] { new CodeArgumentReferenceExpression("SourceMatrix") }) })));
                    oGetAllComponentsMethod.Statements.Add(oPointEnumeratorLoop);

                    foreach (AnchorConnectionPoint oPoint in AnchorPoints)
                    {
                        // Each attached object adds its components only when it is present; empty
                        // anchors contribute nothing.
                        CodeConditionStatement oConversionConditional = new CodeConditionStatement(new CodeBinaryOperatorExpression(new CodePropertyReferenceExpression(new CodeThisReferenceExpression(), oPoint.ID), CodeBinaryOperatorType.IdentityInequality, new CodePrimitiveExpression()), new CodeStatement[] { });
                        oConversionConditional.TrueStatements.AddRange(oPoint.Point.GeneratePreStatements());
                        oConversionConditional.TrueStatements.Add(new CodeVariableDeclarationStatement(typeof(float), "fSX", oPoint.Point.X.GenerateExpression()));
                        oConversionConditional.TrueStatements.Add(new CodeVariableDeclarationStatement(typeof(float), "fEX", new CodePropertyReferenceExpression(new CodePropertyReferenceExpression(new CodePropertyReferenceExpression(new CodeThisReferenceExpression(), oPoint.ID), oPoint.ConnectionPointID), "X")));
                        oConversionConditional.TrueStatements.Add(new CodeVariableDeclarationStatement(typeof(float), "fSY", oPoint.Point.Y.GenerateExpression()));
                        oConversionConditional.TrueStatements.Add(new CodeVariableDeclarationStatement(typeof(float), "fEY", new CodePropertyReferenceExpression(new CodePropertyReferenceExpression(new CodePropertyReferenceExpression(new CodeThisReferenceExpression(), oPoint.ID), oPoint.ConnectionPointID), "Y")));
                        oConversionConditional.TrueStatements.AddRange(oPoint.Point.GeneratePostStatements());
                        oConversionConditional.TrueStatements.Add(new CodeVariableDeclarationStatement(typeof(Matrix), "oConversionMatrix", new CodeObjectCreateExpression(typeof(Matrix))));
                        // Multiply and Translate use GDI+'s default prepend order. The identity
                        // matrix first becomes SourceMatrix, and the anchor offset is then applied
                        // to each point before SourceMatrix.
                        oConversionConditional.TrueStatements.Add(new CodeMethodInvokeExpression(new CodeArgumentReferenceExpression("oConversionMatrix"), "Multiply", new CodeExpression[] {new CodeArgumentReferenceExpression("SourceMatrix")}));
                        oConversionConditional.TrueStatements.Add(new CodeMethodInvokeExpression(new CodeArgumentReferenceExpression("oConversionMatrix"), "Translate", new CodeExpression[] {new CodeSnippetExpression("fSX - fEX"), new CodeSnippetExpression("fSY - fEY")}));

                        // The attached object is referenced here by the bare identifier equal to
                        // the anchor ID, not through this. as elsewhere.
                        oConversionConditional.TrueStatements.Add(new CodeVariableDeclarationStatement(typeof(IEnumerator<IComponent>), "oAnchorComponentEnumerator", new CodeMethodInvokeExpression(new CodePropertyReferenceExpression(new CodeArgumentReferenceExpression(oPoint.ID), "Components"), "GetEnumerator", new CodeExpression[] { })));
                        CodeIterationStatement oAnchorEnumeratorLoop = new CodeIterationStatement(new CodeSnippetStatement(""), new CodeMethodInvokeExpression(new CodeVariableReferenceExpression("oAnchorComponentEnumerator"), "MoveNext", new CodeExpression[] { }), new CodeSnippetStatement(""), new CodeStatement[] { });
                        oAnchorEnumeratorLoop.Statements.Add(new CodeExpressionStatement(new CodeMethodInvokeExpression(new CodeArgumentReferenceExpression("ReturnValue"), "Add", new CodeExpression[] { new CodeMethodInvokeExpression(new CodePropertyReferenceExpression(new CodeVariableReferenceExpression("oAnchorComponentEnumerator"), "Current"), "GetTransformedComponent", new CodeExpression[] { new CodeVariableReferenceExpression("oConversionMatrix") }) })));
                        oConversionConditional.TrueStatements.Add(oAnchorEnumeratorLoop);

                        oGetAllComponentsMethod.Statements.Add(oConversionConditional);
                    }
                    oGetAllComponentsMethod.Statements.Add(new CodeMethodReturnStatement(new CodeArgumentReferenceExpression("ReturnValue")));

                    oReturnValue.Members.Add(oGetAllComponentsMethod);
                }
            }


            // GetAllAnchorPoints returns one pair per anchor: the anchor ID and a new PointD built
            // from its current X and Y expressions.
            if (AnchorPoints.Count > 0)
            {
                CodeMemberMethod oGetAllAnchorPointsMethod = CoreRoutines.GenerateGetAllAnchorPointsMethod();
                if (oGetAllAnchorPointsMethod != null)
                {
                    oGetAllAnchorPointsMethod.Statements.Add(new CodeVariableDeclarationStatement(typeof(List<KeyValuePair<string, PointD>>), "ReturnValue", new CodeObjectCreateExpression(typeof(List<KeyValuePair<string, PointD>>))));
                    foreach (AnchorConnectionPoint oPoint in AnchorPoints)
                    {
                        oGetAllAnchorPointsMethod.Statements.AddRange(oPoint.Point.GeneratePreStatements());
                        oGetAllAnchorPointsMethod.Statements.Add(new CodeMethodInvokeExpression(new CodeVariableReferenceExpression("ReturnValue"), "Add", new CodeExpression[] {new CodeObjectCreateExpression(typeof(KeyValuePair<string, PointD>), new CodeExpression[] {new CodePrimitiveExpression(oPoint.ID), new CodeObjectCreateExpression("PointD", new CodeExpression[] {oPoint.Point.X.GenerateExpression(), oPoint.Point.Y.GenerateExpression()})})}));
                        oGetAllAnchorPointsMethod.Statements.AddRange(oPoint.Point.GeneratePostStatements());
                    }
                    oGetAllAnchorPointsMethod.Statements.Add(new CodeMethodReturnStatement(new CodeArgumentReferenceExpression("ReturnValue")));

                    oReturnValue.Members.Add(oGetAllAnchorPointsMethod);
                }
            }

            // The connection point list override is emitted only when connection points exist and
            // reduction is not enabled; null parameters count as not enabled.
            if (ConnectionPoints.Count > 0)
            {
                if (ScriptGenerationParameters == null || !ScriptGenerationParameters.ValidVersionForEDMLScriptReduction)
                {
                    CodeMemberMethod oGetAllConnectionPointsMethod = CoreRoutines.GenerateGetAllConnectionPointsMethod();
                    if (oGetAllConnectionPointsMethod != null)
                    {
                        oGetAllConnectionPointsMethod.Statements.Add(new CodeVariableDeclarationStatement(typeof(List<KeyValuePair<string, PointD>>), "ReturnValue", new CodeObjectCreateExpression(typeof(List<KeyValuePair<string, PointD>>))));
                        foreach (AConnectionPoint oPoint in ConnectionPoints)
                        {
                            oGetAllConnectionPointsMethod.Statements.AddRange(oPoint.Point.GeneratePreStatements());
                            // Each point is evaluated fresh inside its own pre and post
                            // statements, so the returned positions reflect the current property
                            // values.
                            oGetAllConnectionPointsMethod.Statements.Add(new CodeMethodInvokeExpression(new CodeVariableReferenceExpression("ReturnValue"), "Add", new CodeExpression[] {new CodeObjectCreateExpression(typeof(KeyValuePair<string, PointD>), new CodeExpression[] {new CodePrimitiveExpression(oPoint.ID), new CodeObjectCreateExpression("PointD", new CodeExpression[] {oPoint.Point.X.GenerateExpression(), oPoint.Point.Y.GenerateExpression()})})}));
                            oGetAllConnectionPointsMethod.Statements.AddRange(oPoint.Point.GeneratePostStatements());
                        }
                        oGetAllConnectionPointsMethod.Statements.Add(new CodeMethodReturnStatement(new CodeArgumentReferenceExpression("ReturnValue")));

                        oReturnValue.Members.Add(oGetAllConnectionPointsMethod);
                    }
                }
            }


            // The Translate override is emitted only with anchors. It forwards the ReferencePoint
            // and DestinationPoint arguments to each attached object that is present, so moving
            // the model also moves what is attached to it.
            if (AnchorPoints.Count > 0)
            {
                CodeMemberMethod oTranslateOverrideMethod = CoreRoutines.GenerateTranslateOverrideMethod();
                if (oTranslateOverrideMethod != null)
                {
                    foreach (AnchorConnectionPoint oAnchor in AnchorPoints)
                    {
                        CodeConditionStatement oSingleAnchorConditionStatement = new CodeConditionStatement(new CodeBinaryOperatorExpression(new CodePropertyReferenceExpression(new CodeThisReferenceExpression(), oAnchor.ID), CodeBinaryOperatorType.IdentityInequality, new CodePrimitiveExpression()), new CodeStatement[] {});
                        oSingleAnchorConditionStatement.TrueStatements.Add(new CodeMethodInvokeExpression(new CodePropertyReferenceExpression(new CodeThisReferenceExpression(), oAnchor.ID), "Translate", new CodeExpression[] {new CodeArgumentReferenceExpression("ReferencePoint"), new CodeArgumentReferenceExpression("DestinationPoint")}));

                        oTranslateOverrideMethod.Statements.Add(oSingleAnchorConditionStatement);
                    }
                    oReturnValue.Members.Add(oTranslateOverrideMethod);
                }
            }

            // The declaration is returned without being added to any namespace; callers such as
            // GenerateStandaloneScript place it in one.
            return oReturnValue;
        }
    }
}
