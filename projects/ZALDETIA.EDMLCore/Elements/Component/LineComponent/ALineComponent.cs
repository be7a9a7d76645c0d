/*
 * Models a line component in EDML and chooses its concrete subclass from the LineComponentType
 * attribute. GetFromEDML reads a LineComponent element, creates the subclass that the attribute
 * names, and passes it the element's first child. The subclass's LoadFromEDML then climbs back up
 * through the parents so that each base level reads its own node. GenerateEDML goes the other way:
 * AComponent writes the component node, this level nests a LineComponent element tagged with the
 * type, and the subclass appends its own element below that. ConvertType and GetFromZALDETIAPrime
 * build new line components from existing data.
 */
using System;
using System.Drawing;
using System.Xml;

using ZALDETIA.Controls.RenderControl.Primes;

using WeltaRia.PKLibrary;

using ZALDETIA.EDMLCore.Elements.Point;
using ZALDETIA.EDMLCore.Elements.Value;
using System.CodeDom;

namespace ZALDETIA.EDMLCore.Elements.Component.LineComponent
{
    public abstract class ALineComponent : AComponent
    {
        /// <summary>
        /// Element name that GetFromEDML matches and GenerateEDML writes; each subclass declares
        /// its own constant for the element nested inside this one.
        /// </summary>
        public const string EDMLRootNodeName = "LineComponent";

        /// <summary>
        /// Shared by the subclasses, whose Copy and constructors assign these fields directly, so
        /// those assignments raise no PropertyChanged.
        /// </summary>
        protected AValue oLength;
        protected AValue oColor;

        /// <summary>
        /// Returns null when the node is not named LineComponent, when the type attribute is
        /// missing, or when the type is NotSpecified; for example,
        /// LineComponentType="LastPointLengthAngle" yields a LastPointLengthAngleLineComponent
        /// loaded from the first child.
        /// </summary>
        public static AComponent GetFromEDML(XmlElement SourceNode)
        {
            AComponent RetValue = null;

            if (SourceNode.Name == ALineComponent.EDMLRootNodeName)
            {
                XmlAttribute SourceAttribute = SourceNode.GetAttributeNode("LineComponentType");

                if (SourceAttribute != null)
                {
                    try
                    {
                        switch ((LineComponentTypes)Enum.Parse(typeof(LineComponentTypes), SourceAttribute.Value))
                        {
                            case LineComponentTypes.StartPointEndPoint:
                                RetValue = new StartPointEndPointLineComponent();
                                // The first child must be the subclass element; a text first child
                                // fails the cast and a missing child fails in LoadFromEDML, and
                                // both failures are caught below.
                                RetValue.LoadFromEDML((XmlElement)SourceNode.FirstChild);
                                break;
                            case LineComponentTypes.StartPointLengthAngle:
                                RetValue = new StartPointLengthAngleLineComponent();
                                RetValue.LoadFromEDML((XmlElement)SourceNode.FirstChild);
                                break;
                            case LineComponentTypes.LastPointLengthAngle:
                                RetValue = new LastPointLengthAngleLineComponent();
                                RetValue.LoadFromEDML((XmlElement)SourceNode.FirstChild);
                                break;
                            default:
                                break;
                        }
                    }
                    catch (Exception InnerException)
                    {
                        // Parse, cast and load failures alike surface as one general Exception,
                        // with the cause kept as the inner exception.
                        throw new Exception(
                            "Error occured while parsing XML document", 
                            InnerException);
                    }
                }
            }

            return RetValue;
        }

        public static AComponent GetFromZALDETIAPrime(DrawLine SourceLine)
        {
            // Each coordinate becomes a StaticValue built from its text, tagged "Single", and the
            // result is always a start/end point line.
            return new StartPointEndPointLineComponent(
                new TwoDimensionalPoint(
                    new StaticValue(SourceLine.X1.ToString(), "Single"), 
                    new StaticValue(SourceLine.Y1.ToString(), "Single")),
                new TwoDimensionalPoint(
                    new StaticValue(SourceLine.X2.ToString(), "Single"),
                    new StaticValue(SourceLine.Y2.ToString(), "Single")));
        }

        public ALineComponent()
        { }

        /// <summary>
        /// Builds a fresh component of the requested type that keeps UniqueID, ID and
        /// LinkStartPointToLastEndPoint but resets its geometry to static "0" Double values; Length
        /// and Color of this instance are not carried over, and NotSpecified returns null.
        /// </summary>
        public ALineComponent ConvertType(LineComponentTypes NewType)
        {
            ALineComponent RetValue = null;

            switch (NewType)
            {
                case LineComponentTypes.StartPointEndPoint:
                    RetValue = new StartPointEndPointLineComponent();
                    RetValue.UniqueID = this.UniqueID;
                    ((StartPointEndPointLineComponent)RetValue).ID = this.ID;
                    ((StartPointEndPointLineComponent)RetValue).LinkStartPointToLastEndPoint = this.LinkStartPointToLastEndPoint;
                    ((StartPointEndPointLineComponent)RetValue).StartPoint =
                        new TwoDimensionalPoint(new StaticValue("0", StandardValueTypes.Double.ToString()), 
                                                new StaticValue("0", StandardValueTypes.Double.ToString()));
                    ((StartPointEndPointLineComponent)RetValue).EndPoint =
                        new TwoDimensionalPoint(new StaticValue("0", StandardValueTypes.Double.ToString()),
                                                new StaticValue("0", StandardValueTypes.Double.ToString()));
                    break;
                case LineComponentTypes.StartPointLengthAngle:
                    RetValue = new StartPointLengthAngleLineComponent();
                    RetValue.UniqueID = this.UniqueID;
                    ((StartPointLengthAngleLineComponent)RetValue).ID = this.ID;
                    ((StartPointLengthAngleLineComponent)RetValue).LinkStartPointToLastEndPoint = this.LinkStartPointToLastEndPoint;
                    ((StartPointLengthAngleLineComponent)RetValue).StartPoint =
                        new TwoDimensionalPoint(new StaticValue("0", StandardValueTypes.Double.ToString()),
                                                new StaticValue("0", StandardValueTypes.Double.ToString()));
                    ((StartPointLengthAngleLineComponent)RetValue).Length = new StaticValue("0", StandardValueTypes.Double.ToString());
                    ((StartPointLengthAngleLineComponent)RetValue).Angle = new StaticValue("0", StandardValueTypes.Double.ToString());
                    break;
                // This type has no start point because it begins at the previous component's end
                // point, so only Length and Angle are reset.
                case LineComponentTypes.LastPointLengthAngle:
                    RetValue = new LastPointLengthAngleLineComponent();
                    RetValue.UniqueID = this.UniqueID;
                    ((LastPointLengthAngleLineComponent)RetValue).ID = this.ID;
                    ((LastPointLengthAngleLineComponent)RetValue).LinkStartPointToLastEndPoint = this.LinkStartPointToLastEndPoint;
                    ((LastPointLengthAngleLineComponent)RetValue).Length = new StaticValue("0", StandardValueTypes.Double.ToString());
                    ((LastPointLengthAngleLineComponent)RetValue).Angle = new StaticValue("0", StandardValueTypes.Double.ToString());
                    break;
                default:
                    break;
            }

            return RetValue;
        }

        /// <summary>
        /// Overridden by each concrete type; GenerateEDML writes this value into the attribute that
        /// GetFromEDML later parses.
        /// </summary>
        public virtual LineComponentTypes LineComponentType
        {
            get { return LineComponentTypes.NotSpecified; }
        }

        public override ComponentTypes Type
        {
            get { return ComponentTypes.LineComponent; }
        }

        /// <summary>
        /// Both setters raise PropertyChanged with the property name after storing the value.
        /// </summary>
        public AValue Length
        {
            get { return this.oLength; }
            set
            {
                this.oLength = value;
                this.OnPropertyChanged("Length");
            }
        }

        public AValue Color
        {
            get { return this.oColor; }
            set
            {
                this.oColor = value;
                this.OnPropertyChanged("Color");
            }
        }

        /// <summary>
        /// Adds nothing to the base copy; the cast only throws if the source is not a line
        /// component, and the subclasses copy Length and Color themselves.
        /// </summary>
        public override void Copy(object SourceObject)
        {
            base.Copy(SourceObject);

            ALineComponent SourceLine = (ALineComponent)SourceObject;
        }

        public override void DeepCopy(object SourceObject)
        {
            base.DeepCopy(SourceObject);

            ALineComponent SourceLine = (ALineComponent)SourceObject;
        }

        /// <summary>
        /// SourceNode is the subclass element, and its parent is the LineComponent element; that
        /// element is passed up so that AComponent in turn receives its own parent, the component
        /// node, two levels above.
        /// </summary>
        public override void LoadFromEDML(XmlElement SourceNode)
        {
            // load component elements
            if (SourceNode.ParentNode != null && SourceNode.ParentNode.NodeType == XmlNodeType.Element)
            {
                base.LoadFromEDML((XmlElement)SourceNode.ParentNode);
            }
        }

        /// <summary>
        /// Returns the component node and not RootElement, so a subclass finds the nested
        /// LineComponent element through the deepest child.
        /// </summary>
        public override XmlElement GenerateEDML(XmlDocument ParentDocument, XmlNode ParentNode)
        {
            XmlElement ThisNode = base.GenerateEDML(ParentDocument, ParentNode);

            XmlElement RootElement = ParentDocument.CreateElement(
                ALineComponent.EDMLRootNodeName);

            ThisNode.AppendChild((XmlNode)RootElement);

            RootElement.SetAttribute("LineComponentType", this.LineComponentType.ToString());

            return ThisNode;
        }
    }
}
