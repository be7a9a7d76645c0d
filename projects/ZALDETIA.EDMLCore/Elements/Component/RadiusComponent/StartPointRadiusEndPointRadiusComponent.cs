/*
 * Models a radius component given by its own start point, end point and radius, plus a
 * NegativeSweep flag. The two points and the flag raise change events, and together with the
 * inherited Radius and Color they are copied shallow or deep, read from and written to EDML, and
 * turned into CodeDom for construction. NegativeSweep is stored as an attribute rather than a
 * child element and, unlike the null-checked points and values, is written every time. Loading
 * passes the node's parent to ARadiusComponent first, matching the nesting that GenerateEDML
 * builds under the RadiusComponent node.
 */
using System;
using System.CodeDom;
using System.Xml;
using ZALDETIA.EDMLCore.Elements.Point;
using ZALDETIA.EDMLCore.Elements.Value;

namespace ZALDETIA.EDMLCore.Elements.Component.RadiusComponent;

public class StartPointRadiusEndPointRadiusComponent : ARadiusComponent
{
	public const string EDMLRootNodeName = "StartPointRadiusEndPointRadiusComponent";

	private TwoDimensionalPoint oStartPoint;

	private TwoDimensionalPoint oEndPoint;

	/// <summary>
	/// A plain bool, so unlike the points and values it is never null. Both Copy and DeepCopy
	/// always overwrite it.
	/// </summary>
	private bool bNegativeSweep;

	public TwoDimensionalPoint StartPoint
	{
		get
		{
			return oStartPoint;
		}
		set
		{
			if (oStartPoint != value)
			{
				oStartPoint = value;
				OnStartPointChanged();
				OnPropertyChanged("StartPoint");
			}
		}
	}

	public TwoDimensionalPoint EndPoint
	{
		get
		{
			return oEndPoint;
		}
		set
		{
			if (oEndPoint != value)
			{
				oEndPoint = value;
				OnEndPointChanged();
				OnPropertyChanged("EndPoint");
			}
		}
	}

	public bool NegativeSweep
	{
		get
		{
			return bNegativeSweep;
		}
		set
		{
			if (bNegativeSweep != value)
			{
				bNegativeSweep = value;
				OnNegativeSweepChanged();
				OnPropertyChanged("NegativeSweep");
			}
		}
	}

	public override RadiusComponentTypes RadiusComponentType => RadiusComponentTypes.StartPointRadiusEndPointRadiusComponent;

	public event EventHandler StartPointChanged;

	public event EventHandler EndPointChanged;

	public event EventHandler NegativeSweepChanged;

	public StartPointRadiusEndPointRadiusComponent()
	{
	}

	protected virtual void OnStartPointChanged()
	{
		if (this.StartPointChanged != null)
		{
			this.StartPointChanged(this, new EventArgs());
		}
	}

	protected virtual void OnEndPointChanged()
	{
		if (this.EndPointChanged != null)
		{
			this.EndPointChanged(this, new EventArgs());
		}
	}

	protected virtual void OnNegativeSweepChanged()
	{
		if (this.NegativeSweepChanged != null)
		{
			this.NegativeSweepChanged(this, new EventArgs());
		}
	}

	/// <summary>
	/// Shallow: the clone shares the same point and value instances as this one.
	/// </summary>
	public override object Clone()
	{
		StartPointRadiusEndPointRadiusComponent startPointRadiusEndPointRadiusComponent = new StartPointRadiusEndPointRadiusComponent();
		startPointRadiusEndPointRadiusComponent.Copy(this);
		return startPointRadiusEndPointRadiusComponent;
	}

	public override object DeepClone()
	{
		StartPointRadiusEndPointRadiusComponent startPointRadiusEndPointRadiusComponent = new StartPointRadiusEndPointRadiusComponent();
		startPointRadiusEndPointRadiusComponent.DeepCopy(this);
		return startPointRadiusEndPointRadiusComponent;
	}

	/// <summary>
	/// Fields are assigned directly, so no change events fire. Points and values stay shared with
	/// the source, and a source of another type throws InvalidCastException.
	/// </summary>
	public override void Copy(object SourceObject)
	{
		base.Copy(SourceObject);
		StartPointRadiusEndPointRadiusComponent startPointRadiusEndPointRadiusComponent = (StartPointRadiusEndPointRadiusComponent)SourceObject;
		oStartPoint = startPointRadiusEndPointRadiusComponent.oStartPoint;
		oRadius = startPointRadiusEndPointRadiusComponent.oRadius;
		oEndPoint = startPointRadiusEndPointRadiusComponent.oEndPoint;
		bNegativeSweep = startPointRadiusEndPointRadiusComponent.bNegativeSweep;
		oColor = startPointRadiusEndPointRadiusComponent.oColor;
	}

	/// <summary>
	/// A null point or value in the source keeps this instance's current one. The flag is copied
	/// whether or not anything else is.
	/// </summary>
	public override void DeepCopy(object SourceObject)
	{
		base.DeepCopy(SourceObject);
		StartPointRadiusEndPointRadiusComponent startPointRadiusEndPointRadiusComponent = (StartPointRadiusEndPointRadiusComponent)SourceObject;
		if (startPointRadiusEndPointRadiusComponent.oStartPoint != null)
		{
			oStartPoint = (TwoDimensionalPoint)startPointRadiusEndPointRadiusComponent.oStartPoint.DeepClone();
		}
		if (startPointRadiusEndPointRadiusComponent.oRadius != null)
		{
			oRadius = (AValue)startPointRadiusEndPointRadiusComponent.oRadius.DeepClone();
		}
		if (startPointRadiusEndPointRadiusComponent.oEndPoint != null)
		{
			oEndPoint = (TwoDimensionalPoint)startPointRadiusEndPointRadiusComponent.oEndPoint.DeepClone();
		}
		if (startPointRadiusEndPointRadiusComponent.oColor != null)
		{
			oColor = (AValue)startPointRadiusEndPointRadiusComponent.oColor.DeepClone();
		}
		bNegativeSweep = startPointRadiusEndPointRadiusComponent.bNegativeSweep;
	}

	/// <summary>
	/// The parent RadiusComponent node is loaded by the base first. A node with another name stops
	/// after that. Children are read by name from their first child; unknown names are ignored, a
	/// later duplicate wins, and a non-element child throws InvalidCastException in the foreach
	/// cast.
	/// </summary>
	public override void LoadFromEDML(XmlElement SourceNode)
	{
		if (SourceNode.ParentNode != null && SourceNode.ParentNode.NodeType == XmlNodeType.Element)
		{
			base.LoadFromEDML((XmlElement)SourceNode.ParentNode);
		}
		if (!(SourceNode.Name == "StartPointRadiusEndPointRadiusComponent"))
		{
			return;
		}
		// bool.Parse accepts "True" or "False" in any letter case, as GenerateEDML writes them;
		// any other text throws FormatException. A missing attribute leaves NegativeSweep
		// unchanged.
		foreach (XmlAttribute attribute in SourceNode.Attributes)
		{
			if (attribute.Name == "NegativeSweep")
			{
				NegativeSweep = bool.Parse(attribute.Value);
			}
		}
		foreach (XmlElement childNode in SourceNode.ChildNodes)
		{
			switch (childNode.Name)
			{
			case "StartPoint":
				// The empty point is assigned before its EDML is read, so StartPointChanged and
				// PropertyChanged fire before the point holds the loaded data. EndPoint follows
				// the same order below.
				StartPoint = new TwoDimensionalPoint();
				StartPoint.LoadFromEDML((XmlElement)childNode.FirstChild);
				break;
			case "Radius":
				Radius = AValue.GetFromEDML((XmlElement)childNode.FirstChild);
				break;
			case "EndPoint":
				EndPoint = new TwoDimensionalPoint();
				EndPoint.LoadFromEDML((XmlElement)childNode.FirstChild);
				break;
			case "Color":
				Color = AValue.GetFromEDML((XmlElement)childNode.FirstChild);
				break;
			}
		}
	}

	/// <summary>
	/// Each non-null point or value goes into a named wrapper under this type's element. That
	/// element is attached to the node CoreRoutines.GetDeepestChild picks in the base tree, so the
	/// parent walk in LoadFromEDML reaches the base nodes.
	/// </summary>
	public override XmlElement GenerateEDML(XmlDocument ParentDocument, XmlNode ParentNode)
	{
		XmlElement xmlElement = base.GenerateEDML(ParentDocument, ParentNode);
		XmlElement xmlElement2 = ParentDocument.CreateElement("StartPointRadiusEndPointRadiusComponent");
		CoreRoutines.GetDeepestChild(xmlElement).AppendChild(xmlElement2);
		// Written even when false, as NegativeSweep="False", so loading the element again restores
		// the flag exactly.
		xmlElement2.SetAttribute("NegativeSweep", NegativeSweep.ToString());
		if (StartPoint != null)
		{
			xmlElement2.AppendChild(ParentDocument.CreateElement("StartPoint"));
			xmlElement2.LastChild.AppendChild(StartPoint.GenerateEDML(ParentDocument, xmlElement2.LastChild));
		}
		if (Radius != null)
		{
			xmlElement2.AppendChild(ParentDocument.CreateElement("Radius"));
			xmlElement2.LastChild.AppendChild(Radius.GenerateEDML(ParentDocument, xmlElement2.LastChild));
		}
		if (EndPoint != null)
		{
			xmlElement2.AppendChild(ParentDocument.CreateElement("EndPoint"));
			xmlElement2.LastChild.AppendChild(EndPoint.GenerateEDML(ParentDocument, xmlElement2.LastChild));
		}
		if (Color != null)
		{
			xmlElement2.AppendChild(ParentDocument.CreateElement("Color"));
			xmlElement2.LastChild.AppendChild(Color.GenerateEDML(ParentDocument, xmlElement2.LastChild));
		}
		return xmlElement;
	}

	/// <summary>
	/// Arguments are added only when StartPoint, Radius and EndPoint are all set. Their order is
	/// start point, end point, radius, flag, then Color if set; this differs from the order of the
	/// fields and must match the constructor the generated code calls.
	/// </summary>
	public override CodeExpressionCollection GenerateExpression()
	{
		CodeExpressionCollection codeExpressionCollection = base.GenerateExpression();
		CodeObjectCreateExpression codeObjectCreateExpression = new CodeObjectCreateExpression(ARadiusComponent.EDMLRootNodeName);
		if (StartPoint != null && Radius != null && EndPoint != null)
		{
			// The points become new-point creation expressions, not references to another
			// component, unlike the end-point reference used by the last-point subtype.
			codeObjectCreateExpression.Parameters.Add(StartPoint.GeneratePointCreationExpression());
			codeObjectCreateExpression.Parameters.Add(EndPoint.GeneratePointCreationExpression());
			codeObjectCreateExpression.Parameters.Add(Radius.GenerateExpression());
			// The flag is baked into the generated code as a literal true or false taken at
			// generation time.
			codeObjectCreateExpression.Parameters.Add(new CodePrimitiveExpression(NegativeSweep));
			if (Color != null)
			{
				codeObjectCreateExpression.Parameters.Add(Color.GenerateExpression());
			}
		}
		codeExpressionCollection.Add(codeObjectCreateExpression);
		return codeExpressionCollection;
	}

	/// <summary>
	/// StartPoint, Radius and EndPoint are not null-checked here, so all three must be set before
	/// this is called; only Color may be null.
	/// </summary>
	public override CodeStatementCollection GeneratePreStatements()
	{
		CodeStatementCollection codeStatementCollection = base.GeneratePreStatements();
		codeStatementCollection.AddRange(StartPoint.GeneratePreStatements());
		codeStatementCollection.AddRange(Radius.GeneratePreStatements());
		codeStatementCollection.AddRange(EndPoint.GeneratePreStatements());
		if (Color != null)
		{
			codeStatementCollection.AddRange(Color.GeneratePreStatements());
		}
		return codeStatementCollection;
	}

	/// <summary>
	/// Starts from an empty collection rather than the base result, so only the points and values
	/// contribute post statements.
	/// </summary>
	public override CodeStatementCollection GeneratePostStatements()
	{
		CodeStatementCollection codeStatementCollection = new CodeStatementCollection();
		codeStatementCollection.AddRange(StartPoint.GeneratePostStatements());
		codeStatementCollection.AddRange(Radius.GeneratePostStatements());
		codeStatementCollection.AddRange(EndPoint.GeneratePostStatements());
		if (Color != null)
		{
			codeStatementCollection.AddRange(Color.GeneratePostStatements());
		}
		return codeStatementCollection;
	}

	/// <summary>
	/// Null points and values count as valid. A failed base check skips everything else; otherwise
	/// every non-null member is checked, and each receives ValidationErrorMessage by ref.
	/// </summary>
	public override bool IsElementValid(ref string ValidationErrorMessage)
	{
		bool result = true;
		if (base.IsElementValid(ref ValidationErrorMessage))
		{
			if (StartPoint != null && !StartPoint.IsElementValid(ref ValidationErrorMessage))
			{
				result = false;
			}
			if (Radius != null && !Radius.IsElementValid(ref ValidationErrorMessage))
			{
				result = false;
			}
			if (EndPoint != null && !EndPoint.IsElementValid(ref ValidationErrorMessage))
			{
				result = false;
			}
			if (Color != null && !Color.IsElementValid(ref ValidationErrorMessage))
			{
				result = false;
			}
		}
		else
		{
			result = false;
		}
		return result;
	}
}
