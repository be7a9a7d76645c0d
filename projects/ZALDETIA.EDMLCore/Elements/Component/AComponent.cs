/*
 * Shared base for the drawable components of an EDML script. The static factories pick the
 * concrete component type, either from the Type attribute of a Component XML element or from the
 * runtime type name of a render prime, and hand the inner data to that type's own factory. Every
 * component carries a string ID, seeded with a new GUID, and a flag for linking its start point to
 * the previous end point. GenerateEDML writes both as attributes of the outer Component element
 * and LoadFromEDML reads them back. A derived type such as TextComponent nests its own element
 * inside that outer one and extends the copy, code generation and drawing hooks, calling these
 * base versions first.
 */
using ZALDETIA.EDMLCore.Elements.Component.LineComponent;
using ZALDETIA.EDMLCore.Elements.Point;
using ZALDETIA.EDMLCore.Elements.Value;
using ZALDETIA.Controls.RenderControl;
using ZALDETIA.Controls.RenderControl.Primes;
using ZALDETIA.EDMLCore.Elements.Component.TextComponent;
using ZALDETIA.EDMLCore.Elements.Component.RegionComponent;
using ZALDETIA.EDMLCore.Elements.Component.RadiusComponent;
using EDMLMessage;
using System;
using System.Drawing;
using System.Windows;
using System.Xml;
using System.CodeDom;
using WeltaRia;


namespace ZALDETIA.EDMLCore.Elements.Component
{
    /// <summary>
    /// Abstract base class for all components in an EDML script.
    /// </summary>
    public abstract class AComponent : AExpressionableEDMLElement
    {
        #region Constants

        /// <summary>
        /// Defines the name of the root element in an EDML document for this element
        /// </summary>
        new public const string EDMLRootNodeName = "Component";

        #endregion

        #region Protected Members

        /// <summary>
        /// Unique string identifier for a component. Used by EDML.
        /// </summary>
        private string sID = "";

        /// <summary>
        /// Flags whether this component should be linked to the last component added
        /// </summary>
        private bool bLinkStartPointToLastEndPoint = true;

        #endregion

        #region Public Static Methods

        /// <summary>
        /// Returns null unless SourceNode is named Component and has a Type attribute, and also for
        /// any parsed type the switch does not list, such as NotSpecified. The concrete data is
        /// taken from the first child node, which must be an element. A non-element first child, an
        /// unknown Type name (Enum.Parse throws) or any error inside the type's own factory is
        /// rethrown wrapped in a generic Exception, with the original as InnerException.
        /// </summary>
        public static AComponent GetFromEDML(XmlElement SourceNode)
        {
            AComponent newComponent = null;

            if (SourceNode.Name == EDMLRootNodeName)
            {
                XmlAttribute typeAttribute = SourceNode.GetAttributeNode("Type");

                if (typeAttribute != null)
                {
                    try
                    {
                        switch ((ComponentTypes)Enum.Parse(typeof(ComponentTypes), typeAttribute.Value))
                        {
                            case ComponentTypes.LineComponent:
                                // Each derived factory receives the nested element, for example
                                // the TextComponent element that GenerateEDML writes under this
                                // one, and reads the outer attributes itself through that
                                // element's parent node.
                                newComponent = ALineComponent.GetFromEDML((XmlElement)SourceNode.FirstChild);
                                break;
                            case ComponentTypes.RadiusComponent:
                                newComponent = ARadiusComponent.GetFromEDML((XmlElement)SourceNode.FirstChild);
                                break;
                            case ComponentTypes.TextComponent:
                                newComponent = TextComponent.TextComponent.GetFromEDML((XmlElement)SourceNode.FirstChild);
                                break;
                            case ComponentTypes.RegionComponent:
                                newComponent = RegionComponent.RegionComponent.GetFromEDML((XmlElement)SourceNode.FirstChild);
                                break;

                        }
                    }
                    catch (Exception ex)
                    {
                        throw new Exception("Error occured while parsing XML document", ex);
                    }
                }
            }

            return newComponent;
        }

        /// <summary>
        /// Dispatches on the simple runtime type name only. A subclass with a different name falls
        /// to the default and yields null, and a null SourcePrime throws NullReferenceException at
        /// GetType.
        /// </summary>
        public static AComponent GetFromZALDETIAPrime(Object SourcePrime)
        {
            switch (SourcePrime.GetType().Name)
            {
                case "DrawLine":
                    return ALineComponent.GetFromZALDETIAPrime((DrawLine)SourcePrime);
                case "DrawArc":
                    return ARadiusComponent.GetFromZALDETIAPrime((DrawArc)SourcePrime);
                case "DrawText":
                    return TextComponent.TextComponent.GetFromZALDETIAPrime((DrawText)SourcePrime);
                case "DrawRegion":
                    return RegionComponent.RegionComponent.GetFromZALDETIAPrime((DrawRegion)SourcePrime);
                default:
                    return null;
            }
        }

        #endregion

        #region Public Constructors

        /// <summary>
        /// Default constructor. Definitive constructor for AComponent.
        /// </summary>
        public AComponent()
            : base()
        {
            // Every new instance starts with a distinct GUID string as its ID; LoadFromEDML, Copy
            // and DeepCopy overwrite it with the source's ID.
            this.sID = System.Guid.NewGuid().ToString();
        }

        #endregion

        #region Public Properties

        /// <summary>
        /// LoadFromEDML assigns through this setter, so loading an ID also raises the change
        /// notification.
        /// </summary>
        public string ID
        {
            get
            {
                return sID;
            }
            set
            {
                this.sID = value;
                this.OnPropertyChanged("ID");
            }
        }

        /// <summary>
        /// GenerateEDML writes this with bool.ToString as "True" or "False", which bool.Parse in
        /// LoadFromEDML accepts back.
        /// </summary>
        public bool LinkStartPointToLastEndPoint
        {
            get
            {
                return bLinkStartPointToLastEndPoint;
            }
            set
            {
                bLinkStartPointToLastEndPoint = value;
                OnPropertyChanged("LinkStartPointToLastEndPoint");
            }
        }

        private AnchorOptions oAnchorOption = default(AnchorOptions);
        public AnchorOptions AnchorOption
        {
            get
            {
                return oAnchorOption;
            }
            set
            {
                this.oAnchorOption = value;
                this.OnPropertyChanged("AnchorOption");
            }
        }

        /// <summary>
        /// Creates a new derived type of this component and copies fields into 
        /// the new component that this component has in common with the new one. 
        /// Use this function to convert from one type to another.
        /// </summary>
        /// <param name="NewType"></param>
        /// <returns></returns>
        public AComponent ConvertType(ComponentTypes NewType)
        {
            AComponent new_comp = null;

            // Only the three listed types are produced, and any other NewType, including
            // RegionComponent, returns null. In each case UniqueID, ID and the link flag carry
            // over, so the converted component keeps its identity; nothing else of this component
            // is transferred.
            switch (NewType)
            {
                case ComponentTypes.LineComponent:
                    new_comp = new ZALDETIA.EDMLCore.Elements.Component.LineComponent.StartPointEndPointLineComponent();
                    new_comp.UniqueID = this.UniqueID;
                    new_comp.ID = this.ID;
                    new_comp.LinkStartPointToLastEndPoint = this.LinkStartPointToLastEndPoint;
                    break;
                case ComponentTypes.RadiusComponent:
                    // The radius component gets starting values: point (0, 0), radius 1, start
                    // angle 0 and end angle Math.PI, all as Double static values.
                    // Math.PI.ToString() follows the current culture's decimal separator.
                    new_comp = new RadiusComponent.BrabeRenRadiusStartEndRadiusComponentRadiusComponent();
                    new_comp.UniqueID = this.UniqueID;
                    new_comp.ID = this.ID;
                    new_comp.LinkStartPointToLastEndPoint = this.LinkStartPointToLastEndPoint;
                    ((RadiusComponent.BrabeRenRadiusStartEndRadiusComponentRadiusComponent)new_comp).BrabeRen = new TwoDimensionalPoint(new StaticValue("0", "Double"), new StaticValue("0", "Double"));
                    ((RadiusComponent.BrabeRenRadiusStartEndRadiusComponentRadiusComponent)new_comp).Radius = new StaticValue("1", "Double");
                    ((RadiusComponent.BrabeRenRadiusStartEndRadiusComponentRadiusComponent)new_comp).StartAngle = new StaticValue("0", "Double");
                    ((RadiusComponent.BrabeRenRadiusStartEndRadiusComponentRadiusComponent)new_comp).EndAngle = new StaticValue(Math.PI.ToString(), "Double");
                    break;
                case ComponentTypes.TextComponent:
                    new_comp = new TextComponent.TextComponent();
                    new_comp.UniqueID = this.UniqueID;
                    new_comp.ID = this.ID;
                    new_comp.LinkStartPointToLastEndPoint = this.LinkStartPointToLastEndPoint;
                    break;
            }

            return new_comp;
        }

        #endregion

        #region Public Overridden Virtual Properties

        /// <summary>
        /// Returns the type of this component.
        /// </summary>
        public virtual ComponentTypes Type { get { return ComponentTypes.NotSpecified; } }

        #endregion

        #region Public Virtual Methods

        /// <summary>
        /// The default hooks return a new empty collection on each call, so overrides can take the
        /// base result and AddRange their own parts into it, as TextComponent does.
        /// </summary>
        public virtual CodeStatementCollection GeneratePreStatements()
        {
            CodeStatementCollection statement_Collection = new CodeStatementCollection();
            return statement_Collection;
        }

        public virtual CodeStatementCollection GeneratePostStatements()
        {
            CodeStatementCollection statement_Collection = new CodeStatementCollection();
            return statement_Collection;
        }

        /// <summary>
        /// A derived component that needs a different call, such as TextComponent with its AddText
        /// form, overrides this and can fall back to it. The count tested below includes whatever
        /// the base GenerateExpression contributes, not only the derived type's creation
        /// expression.
        /// </summary>
        public virtual CodeStatementCollection GenerateAddComponentStatements(ScriptGenerationParameters ScriptGenerationParameters)
        {
            CodeStatementCollection statement_Collection = new CodeStatementCollection();
            // The generic path only emits an Add call, and the ID assignment after it, when exactly
            // one construction expression is produced; otherwise nothing is emitted.
            CodeExpressionCollection expressionCollection = this.GenerateExpression();

            if (expressionCollection.Count == 1)
            {
                CodeMethodInvokeExpression methodInvoke = new CodeMethodInvokeExpression(new CodePropertyReferenceExpression(new CodeThisReferenceExpression(), "Components"), "Add", new CodeExpression[] { expressionCollection[0] });
                statement_Collection.Add(methodInvoke);

                // Assigns the ID to the last item in Components, which the Add above has just
                // appended. The index is written as a property named "Count - 1", which makes the
                // generated text read Components[Components.Count - 1].
                statement_Collection.Add(new CodeAssignStatement(new CodePropertyReferenceExpression(new CodeArrayIndexerExpression(new CodePropertyReferenceExpression(new CodeThisReferenceExpression(), "Components"), new CodePropertyReferenceExpression(new CodePropertyReferenceExpression(new CodeThisReferenceExpression(), "Components"), "Count - 1")), "ID"), new CodePrimitiveExpression(this.ID.ToString())));
            }

            return statement_Collection;
        }

        /// <summary>
        /// Does nothing by default; a derived type draws itself on the given Graphics.
        /// </summary>
        public virtual void DrawGDIPrime(Graphics SourceGraphics)
        {
        }

        #endregion

        #region Public Overridden Properties

        public override EDMLElementTypes EDMLElementType
        {
            get
            {
                return EDMLElementTypes.Component;
            }
        }

        #endregion

        #region Public Overridden Methods

        /// <summary>
        /// After the base copy, only the ID and the link flag are taken from the source. The source
        /// must be an AComponent or the cast throws InvalidCastException.
        /// </summary>
        public override void Copy(object SourceObject)
        {
            base.Copy(SourceObject);

            AComponent source = (AComponent)SourceObject;

            this.sID = source.sID;
            this.bLinkStartPointToLastEndPoint = source.bLinkStartPointToLastEndPoint;
        }

        /// <summary>
        /// Takes the same two fields as Copy; they are a string and a bool, so they need no
        /// separate cloning.
        /// </summary>
        public override void DeepCopy(object SourceObject)
        {
            base.DeepCopy(SourceObject);

            AComponent source = (AComponent)SourceObject;

            this.sID = source.sID;
            this.bLinkStartPointToLastEndPoint = source.bLinkStartPointToLastEndPoint;
        }

        /// <summary>
        /// Expects the Component element. Its parent, when it is an element, goes to the base
        /// loader first, so the base reads from the level above Component. ID and
        /// LinkStartPointToLastEndPoint go through the properties; Type is left to GetFromEDML. An
        /// unparsable link value makes bool.Parse throw FormatException.
        /// </summary>
        public override void LoadFromEDML(XmlElement SourceNode)
        {
            //Load the value of the parent node
            if (SourceNode.ParentNode != null && SourceNode.ParentNode.NodeType == XmlNodeType.Element)
            {
                base.LoadFromEDML((XmlElement)SourceNode.ParentNode);
            }

            //Now load my stuff
            if (SourceNode.Name == EDMLRootNodeName)
            {
                foreach (XmlAttribute attribute in SourceNode.Attributes)
                {
                    switch (attribute.Name)
                    {
                        case "ID":
                            this.ID = attribute.Value;
                            break;
                        case "LinkStartPointToLastEndPoint":
                            this.LinkStartPointToLastEndPoint = bool.Parse(attribute.Value);
                            break;

                    }
                }
            }
        }

        /// <summary>
        /// Creates a Component element without attaching it, so the caller appends the returned
        /// element. Type.ToString() writes the enum name that GetFromEDML parses back with
        /// Enum.Parse, and derived overrides place their own element under this one.
        /// </summary>
        public override XmlElement GenerateEDML(XmlDocument ParentDocument, XmlNode ParentNode)
        {
            XmlElement new_element;
            new_element = ParentDocument.CreateElement(AComponent.EDMLRootNodeName);
            new_element.SetAttribute("ID", this.ID);
            new_element.SetAttribute("Type", this.Type.ToString());
            new_element.SetAttribute("LinkStartPointToLastEndPoint", this.LinkStartPointToLastEndPoint.ToString());
            return new_element;
        }

        #endregion

    }
}
