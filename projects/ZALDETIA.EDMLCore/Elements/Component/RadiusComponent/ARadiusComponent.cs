/*
 * Defines the shared base for components described by a radius, and picks between the four
 * concrete subtypes it knows. A RadiusComponentTypes value chooses the subtype in ConvertType and
 * GetFromEDML, and it is also the value GenerateEDML writes in the RadiusComponentType attribute.
 * The saved form nests three levels: the element built by AComponent, a RadiusComponent child
 * carrying the type attribute, and the subtype's own element. LoadFromEDML at each level passes
 * its node's parent to the level above, so each class reads its own node. Radius and Color are
 * held here, but the subtypes copy, load and write them.
 */
using System;
using System.CodeDom;
using System.Xml;
using ZALDETIA.Controls.RenderControl.Primes;
using ZALDETIA.EDMLCore.Elements.Point;
using ZALDETIA.EDMLCore.Elements.Value;
using static WeltaRia.PKLibrary.SharedLibrary;

namespace ZALDETIA.EDMLCore.Elements.Component.RadiusComponent;

public abstract class ARadiusComponent : AComponent
{
    public const string EDMLRootNodeName = "RadiusComponent";

    /// <summary>
    /// Held here, but only the subtypes copy, clone, load and write it; this class's Copy,
    /// DeepCopy, LoadFromEDML and GenerateEDML never touch oRadius or oColor.
    /// </summary>
    protected AValue oRadius;

    protected AValue oColor;

    public AValue Radius
    {
        get
        {
            return oRadius;
        }
        set
        {
            // Assigning the value already held raises neither RadiusChanged nor PropertyChanged.
            if (oRadius != value)
            {
                oRadius = value;
                OnRadiusChanged();
                OnPropertyChanged("Radius");
            }
        }
    }

    public new AValue Color
    {
        get
        {
            return oColor;
        }
        set
        {
            // Unlike Radius, this setter has no equality check: every assignment raises
            // PropertyChanged, and there is no ColorChanged event.
            oColor = value;
            OnPropertyChanged("Color");
        }
    }

    /// <summary>
    /// Subtypes override this. The base value NotSpecified has no case in ConvertType or
    /// GetFromEDML, so both return null for it.
    /// </summary>
    public virtual RadiusComponentTypes RadiusComponentType => RadiusComponentTypes.NotSpecified;

    public override ComponentTypes Type => ComponentTypes.RadiusComponent;

    public event EventHandler RadiusChanged;

    public ARadiusComponent()
    {
    }

    protected virtual void OnRadiusChanged()
    {
        if (this.RadiusChanged != null)
        {
            this.RadiusChanged(this, new EventArgs());
        }
    }

    /// <summary>
    /// Builds a new component of NewType that keeps only UniqueID, ID and
    /// LinkStartPointToLastEndPoint from this one. The geometry is reset to fixed defaults and not
    /// carried over, and the result is null for any type without a case. For example, converting to
    /// the centre-and-angles type gives centre (0,0), radius 1, start 0 and end 2π, about 6.2832,
    /// which is a whole turn.
    /// </summary>
    public ARadiusComponent ConvertType(RadiusComponentTypes NewType)
    {
        ARadiusComponent aRadiusComponent = null;
        switch (NewType)
        {
            case RadiusComponentTypes.BrabeRenRadiusStartEndRadiusComponent:
                aRadiusComponent = new BrabeRenRadiusStartEndRadiusComponentRadiusComponent();
                aRadiusComponent.UniqueID = UniqueID;
                aRadiusComponent.ID = ID;
                aRadiusComponent.LinkStartPointToLastEndPoint = LinkStartPointToLastEndPoint;
                ((BrabeRenRadiusStartEndRadiusComponentRadiusComponent)aRadiusComponent).BrabeRen = new TwoDimensionalPoint(new StaticValue("0", "Double"), new StaticValue("0", "Double"));
                ((BrabeRenRadiusStartEndRadiusComponentRadiusComponent)aRadiusComponent).Radius = new StaticValue("1", "Double");
                ((BrabeRenRadiusStartEndRadiusComponentRadiusComponent)aRadiusComponent).StartAngle = new StaticValue("0", "Double");
                ((BrabeRenRadiusStartEndRadiusComponentRadiusComponent)aRadiusComponent).EndAngle = new StaticValue((Math.PI * 2.0).ToString(), "Double");
                break;
            case RadiusComponentTypes.StartPointRadiusEndPointRadiusComponent:
                aRadiusComponent = new StartPointRadiusEndPointRadiusComponent();
                aRadiusComponent.UniqueID = UniqueID;
                aRadiusComponent.ID = ID;
                aRadiusComponent.LinkStartPointToLastEndPoint = LinkStartPointToLastEndPoint;
                ((StartPointRadiusEndPointRadiusComponent)aRadiusComponent).StartPoint = new TwoDimensionalPoint(new StaticValue("0", "Double"), new StaticValue("0", "Double"));
                ((StartPointRadiusEndPointRadiusComponent)aRadiusComponent).Radius = new StaticValue("1", "Double");
                ((StartPointRadiusEndPointRadiusComponent)aRadiusComponent).EndPoint = new TwoDimensionalPoint(new StaticValue("1", "Double"), new StaticValue("1", "Double"));
                break;
            case RadiusComponentTypes.LastPointRadiusEndPointRadiusComponent:
                aRadiusComponent = new LastPointRadiusEndPointRadiusComponent();
                aRadiusComponent.UniqueID = UniqueID;
                aRadiusComponent.ID = ID;
                aRadiusComponent.LinkStartPointToLastEndPoint = LinkStartPointToLastEndPoint;
                ((LastPointRadiusEndPointRadiusComponent)aRadiusComponent).Radius = new StaticValue("1", "Double");
                ((LastPointRadiusEndPointRadiusComponent)aRadiusComponent).EndPoint = new TwoDimensionalPoint(new StaticValue("1", "Double"), new StaticValue("1", "Double"));
                break;
            // This type has no start point of its own, so only radius and angles are set. The end
            // angle π, about 3.1416, is half a turn from 0. ToString formats it with the current
            // culture.
            case RadiusComponentTypes.LastPointRadiusStartAngleEndAngleRadiusComponent:
                aRadiusComponent = new LastPointRadiusStartAngleEndAngleRadiusComponent();
                aRadiusComponent.UniqueID = UniqueID;
                aRadiusComponent.ID = ID;
                aRadiusComponent.LinkStartPointToLastEndPoint = LinkStartPointToLastEndPoint;
                ((LastPointRadiusStartAngleEndAngleRadiusComponent)aRadiusComponent).Radius = new StaticValue("1", "Double");
                ((LastPointRadiusStartAngleEndAngleRadiusComponent)aRadiusComponent).StartAngle = new StaticValue("0", "Double");
                ((LastPointRadiusStartAngleEndAngleRadiusComponent)aRadiusComponent).EndAngle = new StaticValue(Math.PI.ToString(), "Double");
                break;
        }
        return aRadiusComponent;
    }

    /// <summary>
    /// Factory for the RadiusComponent node that GenerateEDML writes. It reads RadiusComponentType,
    /// creates that subtype and hands it the node's first child, which is the subtype's own
    /// element. It returns null when the node has another name, lacks the attribute, or names a
    /// type without a case. Any exception while parsing or loading, an unknown enum name included,
    /// is rethrown wrapped, with the original as InnerException.
    /// </summary>
    public static AComponent GetFromEDML(XmlElement SourceNode)
    {
        AComponent result = null;
        if (SourceNode.Name == "RadiusComponent")
        {
            XmlAttribute attributeNode = SourceNode.GetAttributeNode("RadiusComponentType");
            if (attributeNode != null)
            {
                try
                {
                    switch ((RadiusComponentTypes)Enum.Parse(typeof(RadiusComponentTypes), attributeNode.Value))
                    {
                        case RadiusComponentTypes.BrabeRenRadiusStartEndRadiusComponent:
                            result = new BrabeRenRadiusStartEndRadiusComponentRadiusComponent();
                            // The child is passed rather than SourceNode because the subtype's
                            // LoadFromEDML walks back up through the parents so the base classes
                            // can read their nodes.
                            result.LoadFromEDML((XmlElement)SourceNode.FirstChild);
                            break;
                        case RadiusComponentTypes.StartPointRadiusEndPointRadiusComponent:
                            result = new StartPointRadiusEndPointRadiusComponent();
                            result.LoadFromEDML((XmlElement)SourceNode.FirstChild);
                            break;
                        case RadiusComponentTypes.LastPointRadiusEndPointRadiusComponent:
                            result = new LastPointRadiusEndPointRadiusComponent();
                            result.LoadFromEDML((XmlElement)SourceNode.FirstChild);
                            break;
                        case RadiusComponentTypes.LastPointRadiusStartAngleEndAngleRadiusComponent:
                            result = new LastPointRadiusStartAngleEndAngleRadiusComponent();
                            result.LoadFromEDML((XmlElement)SourceNode.FirstChild);
                            break;
                    }
                }
                catch (Exception innerException)
                {
                    throw new Exception("Error occured while parsing XML document", innerException);
                }
            }
        }
        return result;
    }

    /// <summary>
    /// Converts a DrawArc into the centre/radius/start/end subtype and stores each number as Single
    /// text. The angles are read as degrees and converted: StartAngleRaw 90 becomes about 1.5708
    /// radians, and 360 becomes about 6.2832.
    /// </summary>
    public static AComponent GetFromZALDETIAPrime(DrawArc SourceArc)
    {
        return new BrabeRenRadiusStartEndRadiusComponentRadiusComponent(
            new TwoDimensionalPoint(
                new StaticValue(SourceArc.CenterX.ToString(), "Single"),
                new StaticValue(SourceArc.CenterY.ToString(), "Single")),
            new StaticValue(SourceArc.Radius.ToString(), "Single"),
            new StaticValue((((MathHelpers.ConvertDegreesToRadians(SourceArc.StartAngleRaw))).ToString()), "Single"),
            new StaticValue((((MathHelpers.ConvertDegreesToRadians(SourceArc.EndAngleRaw))).ToString()), "Single")
            );
    }

    /// <summary>
    /// The discarded cast only checks the type. A source that is not an ARadiusComponent throws
    /// InvalidCastException, after the base copy has already run.
    /// </summary>
    public override void Copy(object SourceObject)
    {
        base.Copy(SourceObject);
		_ = (ARadiusComponent)SourceObject;
	}

    /// <summary>
    /// Same type check as Copy. Deep copies of Radius and Color happen in the subtypes.
    /// </summary>
    public override void DeepCopy(object SourceObject)
    {
        base.DeepCopy(SourceObject);
		_ = (ARadiusComponent)SourceObject;
	}

    /// <summary>
    /// Receives the RadiusComponent node from a subtype and passes that node's parent, the
    /// AComponent element, to the base. Nothing is read at this level, because GetFromEDML has
    /// already used the type attribute. With no element parent, the base load is skipped.
    /// </summary>
    public override void LoadFromEDML(XmlElement SourceNode)
    {
        if (SourceNode.ParentNode != null && SourceNode.ParentNode.NodeType == XmlNodeType.Element)
        {
            base.LoadFromEDML((XmlElement)SourceNode.ParentNode);
        }
	}

    /// <summary>
    /// Appends the RadiusComponent node under the element the base built and tags it with the
    /// subtype's enum name, which Enum.Parse in GetFromEDML reads back. It returns the base
    /// element, not the new child, so subtypes must locate the node themselves.
    /// </summary>
    public override XmlElement GenerateEDML(XmlDocument ParentDocument, XmlNode ParentNode)
    {
        XmlElement xmlElement = base.GenerateEDML(ParentDocument, ParentNode);
        XmlElement xmlElement2 = ParentDocument.CreateElement("RadiusComponent");
        xmlElement.AppendChild(xmlElement2);
        xmlElement2.SetAttribute("RadiusComponentType", RadiusComponentType.ToString());
        return xmlElement;
    }
}
