/*
 * Models a radius component given by a radius and a start and an end angle, with no start point of
 * its own; its generated construction code takes the EndPoint of the last entry in Components as
 * its first argument. Beyond the inherited Radius and Color it holds two angle values, each with a
 * change event. Clone and DeepClone go through Copy and DeepCopy. LoadFromEDML and GenerateEDML
 * read and write this type's element nested under the RadiusComponent node. The Generate methods
 * emit CodeDom for creating the object and for the statements around that creation.
 */
using System;
using System.CodeDom;
using System.Xml;
using ZALDETIA.EDMLCore.Elements.Value;

namespace ZALDETIA.EDMLCore.Elements.Component.RadiusComponent;

public class LastPointRadiusStartAngleEndAngleRadiusComponent : ARadiusComponent
{
	/// <summary>
	/// Hides the base constant: this is the subtype's element name, while
	/// ARadiusComponent.EDMLRootNodeName stays "RadiusComponent".
	/// </summary>
	public const string EDMLRootNodeName = "LastPointRadiusStartAngleEndAngleRadiusComponent";

	private AValue oStartAngle;

	private AValue oEndAngle;

	public AValue StartAngle
	{
		get
		{
			return oStartAngle;
		}
		set
		{
			if (oStartAngle != value)
			{
				oStartAngle = value;
				OnStartAngleChanged();
				OnPropertyChanged("StartAngle");
			}
		}
	}

	public AValue EndAngle
	{
		get
		{
			return oEndAngle;
		}
		set
		{
			if (oEndAngle != value)
			{
				oEndAngle = value;
				OnEndAngleChanged();
				OnPropertyChanged("EndAngle");
			}
		}
	}

	public override RadiusComponentTypes RadiusComponentType => RadiusComponentTypes.LastPointRadiusStartAngleEndAngleRadiusComponent;

	public event EventHandler StartAngleChanged;

	public event EventHandler EndAngleChanged;

	public LastPointRadiusStartAngleEndAngleRadiusComponent()
	{
	}

	protected virtual void OnStartAngleChanged()
	{
		if (this.StartAngleChanged != null)
		{
			this.StartAngleChanged(this, new EventArgs());
		}
	}

	protected virtual void OnEndAngleChanged()
	{
		if (this.EndAngleChanged != null)
		{
			this.EndAngleChanged(this, new EventArgs());
		}
	}

	/// <summary>
	/// Shallow: through Copy, the clone shares the same AValue instances as this one.
	/// </summary>
	public override object Clone()
	{
		LastPointRadiusStartAngleEndAngleRadiusComponent lastPointRadiusStartAngleEndAngleRadiusComponent = new LastPointRadiusStartAngleEndAngleRadiusComponent();
		lastPointRadiusStartAngleEndAngleRadiusComponent.Copy(this);
		return lastPointRadiusStartAngleEndAngleRadiusComponent;
	}

	public override object DeepClone()
	{
		LastPointRadiusStartAngleEndAngleRadiusComponent lastPointRadiusStartAngleEndAngleRadiusComponent = new LastPointRadiusStartAngleEndAngleRadiusComponent();
		lastPointRadiusStartAngleEndAngleRadiusComponent.DeepCopy(this);
		return lastPointRadiusStartAngleEndAngleRadiusComponent;
	}

	/// <summary>
	/// Fields are assigned directly, so no change events fire. Radius and color are copied here
	/// because the base Copy does not copy them. A source of another type throws
	/// InvalidCastException.
	/// </summary>
	public override void Copy(object SourceObject)
	{
		base.Copy(SourceObject);
		LastPointRadiusStartAngleEndAngleRadiusComponent lastPointRadiusStartAngleEndAngleRadiusComponent = (LastPointRadiusStartAngleEndAngleRadiusComponent)SourceObject;
		oRadius = lastPointRadiusStartAngleEndAngleRadiusComponent.oRadius;
		oStartAngle = lastPointRadiusStartAngleEndAngleRadiusComponent.oStartAngle;
		oEndAngle = lastPointRadiusStartAngleEndAngleRadiusComponent.oEndAngle;
		oColor = lastPointRadiusStartAngleEndAngleRadiusComponent.oColor;
	}

	/// <summary>
	/// A null field in the source leaves this instance's current value in place rather than
	/// clearing it. On a fresh DeepClone target, that value is null anyway.
	/// </summary>
	public override void DeepCopy(object SourceObject)
	{
		base.DeepCopy(SourceObject);
		LastPointRadiusStartAngleEndAngleRadiusComponent lastPointRadiusStartAngleEndAngleRadiusComponent = (LastPointRadiusStartAngleEndAngleRadiusComponent)SourceObject;
		if (lastPointRadiusStartAngleEndAngleRadiusComponent.oRadius != null)
		{
			oRadius = (AValue)lastPointRadiusStartAngleEndAngleRadiusComponent.oRadius.DeepClone();
		}
		if (lastPointRadiusStartAngleEndAngleRadiusComponent.oStartAngle != null)
		{
			oStartAngle = (AValue)lastPointRadiusStartAngleEndAngleRadiusComponent.oStartAngle.DeepClone();
		}
		if (lastPointRadiusStartAngleEndAngleRadiusComponent.oEndAngle != null)
		{
			oEndAngle = (AValue)lastPointRadiusStartAngleEndAngleRadiusComponent.oEndAngle.DeepClone();
		}
		if (lastPointRadiusStartAngleEndAngleRadiusComponent.oColor != null)
		{
			oColor = (AValue)lastPointRadiusStartAngleEndAngleRadiusComponent.oColor.DeepClone();
		}
	}

	/// <summary>
	/// The parent node, which is the RadiusComponent node, goes to the base first, so base data
	/// loads before the values. Each known child holds its value as its own first child. Unknown
	/// names are skipped, and a later duplicate overwrites an earlier one. Values go through the
	/// setters, so change events fire during loading.
	/// </summary>
	public override void LoadFromEDML(XmlElement SourceNode)
	{
		if (SourceNode.ParentNode != null && SourceNode.ParentNode.NodeType == XmlNodeType.Element)
		{
			base.LoadFromEDML((XmlElement)SourceNode.ParentNode);
		}
		// A node with another name still gets the base load but loads no values.
		if (!(SourceNode.Name == "LastPointRadiusStartAngleEndAngleRadiusComponent"))
		{
			return;
		}
		// foreach casts each child to XmlElement, so a non-element child such as an XML comment
		// throws InvalidCastException.
		foreach (XmlElement childNode in SourceNode.ChildNodes)
		{
			switch (childNode.Name)
			{
			case "Radius":
				Radius = AValue.GetFromEDML((XmlElement)childNode.FirstChild);
				break;
			case "StartAngle":
				StartAngle = AValue.GetFromEDML((XmlElement)childNode.FirstChild);
				break;
			case "EndAngle":
				EndAngle = AValue.GetFromEDML((XmlElement)childNode.FirstChild);
				break;
			case "Color":
				Color = AValue.GetFromEDML((XmlElement)childNode.FirstChild);
				break;
			}
		}
	}

	/// <summary>
	/// Writes each non-null value as a named wrapper holding that value's own EDML, which is the
	/// shape LoadFromEDML reads back. Null values are left out, so they are absent when the element
	/// is loaded again.
	/// </summary>
	public override XmlElement GenerateEDML(XmlDocument ParentDocument, XmlNode ParentNode)
	{
		XmlElement xmlElement = base.GenerateEDML(ParentDocument, ParentNode);
		XmlElement xmlElement2 = ParentDocument.CreateElement("LastPointRadiusStartAngleEndAngleRadiusComponent");
		// The element is attached to the node that CoreRoutines.GetDeepestChild picks in the base
		// tree, not to the returned root, so that the parent walk in LoadFromEDML finds the base
		// nodes above it.
		CoreRoutines.GetDeepestChild(xmlElement).AppendChild(xmlElement2);
		if (Radius != null)
		{
			xmlElement2.AppendChild(ParentDocument.CreateElement("Radius"));
			// LastChild is the wrapper just appended, so the value's EDML is nested inside it.
			xmlElement2.LastChild.AppendChild(Radius.GenerateEDML(ParentDocument, xmlElement2.LastChild));
		}
		if (StartAngle != null)
		{
			xmlElement2.AppendChild(ParentDocument.CreateElement("StartAngle"));
			xmlElement2.LastChild.AppendChild(StartAngle.GenerateEDML(ParentDocument, xmlElement2.LastChild));
		}
		if (EndAngle != null)
		{
			xmlElement2.AppendChild(ParentDocument.CreateElement("EndAngle"));
			xmlElement2.LastChild.AppendChild(EndAngle.GenerateEDML(ParentDocument, xmlElement2.LastChild));
		}
		if (Color != null)
		{
			xmlElement2.AppendChild(ParentDocument.CreateElement("Color"));
			xmlElement2.LastChild.AppendChild(Color.GenerateEDML(ParentDocument, xmlElement2.LastChild));
		}
		return xmlElement;
	}

	/// <summary>
	/// Adds one object-creation expression to the base collection. Arguments are added only when
	/// Radius, StartAngle and EndAngle are all set. Their order is the last component's end point,
	/// start angle, end angle, radius, then Color if it is set; otherwise the expression has no
	/// arguments. This order must match the constructor the generated code calls.
	/// </summary>
	public override CodeExpressionCollection GenerateExpression()
	{
		CodeExpressionCollection codeExpressionCollection = base.GenerateExpression();
		CodeObjectCreateExpression codeObjectCreateExpression = new CodeObjectCreateExpression(ARadiusComponent.EDMLRootNodeName);
		if (Radius != null && StartAngle != null && EndAngle != null)
		{
			// Builds this.Components[this.Components.Count - 1].EndPoint. The member name "Count -
			// 1" is emitted as text, giving the last index, which is -1 if Components is empty
			// when the generated code runs.
			codeObjectCreateExpression.Parameters.Add(new CodePropertyReferenceExpression(new CodeArrayIndexerExpression(new CodePropertyReferenceExpression(new CodeThisReferenceExpression(), "Components"), new CodePropertyReferenceExpression(new CodePropertyReferenceExpression(new CodeThisReferenceExpression(), "Components"), "Count - 1")), "EndPoint"));
			codeObjectCreateExpression.Parameters.Add(StartAngle.GenerateExpression());
			codeObjectCreateExpression.Parameters.Add(EndAngle.GenerateExpression());
			codeObjectCreateExpression.Parameters.Add(Radius.GenerateExpression());
			if (Color != null)
			{
				codeObjectCreateExpression.Parameters.Add(Color.GenerateExpression());
			}
		}
		codeExpressionCollection.Add(codeObjectCreateExpression);
		return codeExpressionCollection;
	}

	/// <summary>
	/// Unlike GenerateExpression, this method does not null-check Radius, StartAngle or EndAngle,
	/// so all three must be set before it is called; only Color may be null.
	/// </summary>
	public override CodeStatementCollection GeneratePreStatements()
	{
		CodeStatementCollection codeStatementCollection = base.GeneratePreStatements();
		codeStatementCollection.AddRange(Radius.GeneratePreStatements());
		codeStatementCollection.AddRange(StartAngle.GeneratePreStatements());
		codeStatementCollection.AddRange(EndAngle.GeneratePreStatements());
		if (Color != null)
		{
			codeStatementCollection.AddRange(Color.GeneratePreStatements());
		}
		return codeStatementCollection;
	}

	/// <summary>
	/// Starts from an empty collection rather than the base result, so only the values contribute.
	/// It has the same non-null requirement as GeneratePreStatements.
	/// </summary>
	public override CodeStatementCollection GeneratePostStatements()
	{
		CodeStatementCollection codeStatementCollection = new CodeStatementCollection();
		codeStatementCollection.AddRange(Radius.GeneratePostStatements());
		codeStatementCollection.AddRange(StartAngle.GeneratePostStatements());
		codeStatementCollection.AddRange(EndAngle.GeneratePostStatements());
		if (Color != null)
		{
			codeStatementCollection.AddRange(Color.GeneratePostStatements());
		}
		return codeStatementCollection;
	}

	/// <summary>
	/// Null values count as valid. If the base check fails, nothing else is checked. Otherwise
	/// every non-null value is checked even after one fails, and each one receives the same
	/// ValidationErrorMessage by ref.
	/// </summary>
	public override bool IsElementValid(ref string ValidationErrorMessage)
	{
		bool result = true;
		if (base.IsElementValid(ref ValidationErrorMessage))
		{
			if (Radius != null && !Radius.IsElementValid(ref ValidationErrorMessage))
			{
				result = false;
			}
			if (StartAngle != null && !StartAngle.IsElementValid(ref ValidationErrorMessage))
			{
				result = false;
			}
			if (EndAngle != null && !EndAngle.IsElementValid(ref ValidationErrorMessage))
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
