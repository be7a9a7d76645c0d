using System;
using System.Xml;
using System.Collections;
using System.Collections.Generic;
using System.CodeDom;
using ZALDETIA.EDMLCore.Elements.Value;
using ZALDETIA.Controls.RenderControl.Primes;
using WeltaRia;
using Drawing = System.Drawing;

namespace ZALDETIA.EDMLCore.Elements.Component.RegionComponent
{
	/// <summary>
	/// Contains the data and methods for a RegionComponent object.
	/// </summary>
	public class RegionComponent : AComponent
	{
		#region Public Constants

		/// <summary>
		/// This is the root node name for the RegionComponent EDML export.
		/// </summary>
		public const string EDMLRootNodeName = "RegionComponent";

		#endregion

		#region Public Static Methods

		/// <summary>
		/// Builds a RegionComponent from an XML element.
		/// </summary>
		/// <param name="SourceNode">An XmlElement object to load data from</param>
		/// <returns>The new component, or null if the node is not a RegionComponent.</returns>
		public static AComponent GetFromEDML(System.Xml.XmlElement SourceNode)
		{
			AComponent _returnComponent = null;

			// Returns null, not an exception, for an element with any other name; errors while
			// loading are wrapped in a general exception.
			if (SourceNode.Name == EDMLRootNodeName)
			{
				try
				{
					_returnComponent = new RegionComponent();
					_returnComponent.LoadFromEDML(SourceNode);
				}
				catch (Exception _exception)
				{
					throw new Exception("Error occured while parsing XML document", _exception);
				}
			}

			return _returnComponent;
		}

		/// <summary>
		/// Builds a RegionComponent from a DrawRegion prime.
		/// </summary>
		/// <param name="SourceRegion">A DrawRegion object</param>
		/// <returns>A RegionComponent object.</returns>
		public static AComponent GetFromZALDETIAPrime(DrawRegion SourceRegion)
		{
			// The fill color is stored as its ARGB value written as decimal text with the
			// "Integer" type.
			return new RegionComponent(SourceRegion.RegionItems, new StaticValue(SourceRegion.Fill.ToArgb().ToString(), "Integer"));
		}

		#endregion

		#region Public Type Methods

		/// <summary>
		/// The type of component.
		/// </summary>
		public override ComponentTypes Type {get{return ComponentTypes.RegionComponent;}}

		#endregion

		#region Public Constructors

		/// <summary>
		/// Creates an empty region.
		/// </summary>
		public RegionComponent()
		{
			// Color is explicitly null until a value is given.
			Components = new ArrayList();
			Color = null;
		}

		/// <summary>
		/// Constructor to build a RegionComponent from a list of primes or library components.
		/// </summary>
		/// <param name="NewComponents">An ArrayList of line and arc items</param>
		/// <param name="NewColor">A Value object for the fill color</param>
		public RegionComponent(ArrayList NewComponents, AValue NewColor) : this()
		{
			// The list is replaced even though the chained constructor already created one.
			Components = new ArrayList();

			foreach (object _item in NewComponents)
			{
				// Items are matched by full type name, so derived types and any other item types
				// are silently dropped.
				switch (_item.GetType().ToString())
				{
					case "ZALDETIA.Controls.RenderControl.Primes.DrawLine":
						Components.Add(LineComponent.ALineComponent.GetFromZALDETIAPrime((DrawLine)_item));
						break;
					case "ZALDETIA.Controls.RenderControl.Primes.DrawArc":
						Components.Add(RadiusComponent.ARadiusComponent.GetFromZALDETIAPrime((DrawArc)_item));
						break;
					case "WeltaRia.PKLibrary.LineComponent":
						Components.Add(LineComponent.ALineComponent.GetFromZALDETIAPrime(((WeltaRia.PKLibrary.LineComponent)_item).GeneratePrime()));
						break;
					case "WeltaRia.PKLibrary.RadiusComponent":
						Components.Add(RadiusComponent.ARadiusComponent.GetFromZALDETIAPrime(((WeltaRia.PKLibrary.RadiusComponent)_item).GeneratePrime()));
						break;
				}
			}

			// The color is set after the items are converted.
			Color = NewColor;
		}

		/// <summary>
		/// Constructor to build a RegionComponent from a list of library components.
		/// </summary>
		/// <param name="NewComponents">A list of IComponent objects</param>
		/// <param name="NewColor">A Value object for the fill color</param>
		public RegionComponent(List<WeltaRia.PKLibrary.IComponent> NewComponents, AValue NewColor) : this()
		{
			Components = new ArrayList();

			foreach (WeltaRia.PKLibrary.IComponent _item in NewComponents)
			{
				// Items with a component type other than line or radius are skipped.
				switch (_item.ComponentType)
				{
					case WeltaRia.PKLibrary.ComponentTypes.Line:
						Components.Add(LineComponent.ALineComponent.GetFromZALDETIAPrime(((WeltaRia.PKLibrary.LineComponent)_item).GeneratePrime()));
						break;
					case WeltaRia.PKLibrary.ComponentTypes.Radius:
						Components.Add(RadiusComponent.ARadiusComponent.GetFromZALDETIAPrime(((WeltaRia.PKLibrary.RadiusComponent)_item).GeneratePrime()));
						break;
				}
			}

			Color = NewColor;
		}

		#endregion

		#region Public Properties

		/// <summary>
		/// A Value object that defines the fill color of the region.
		/// </summary>
		public AValue Color { get; set; }

		/// <summary>
		/// The line and arc components that outline the region.
		/// </summary>
		public ArrayList Components { get; set; }

		#endregion

		#region Public Methods

		/// <summary>
		/// Copies another RegionComponent.
		/// </summary>
		/// <param name="SourceObject">A RegionComponent object.</param>
		public override void Copy(object SourceObject)
		{
			base.Copy (SourceObject);
			RegionComponent OriginalComponent = (RegionComponent)SourceObject;
			// The component list itself is shared, so adding or removing items here changes the
			// source region too.
			Components = OriginalComponent.Components;
			Color = OriginalComponent.Color;
		}

		/// <summary>
		/// Makes a Deep copy of another RegionComponent.
		/// </summary>
		/// <param name="SourceObject">A RegionComponent object.</param>
		public override void DeepCopy(object SourceObject)
		{
			base.DeepCopy (SourceObject);
			RegionComponent OriginalComponent = (RegionComponent)SourceObject;
			ArrayList _components = new ArrayList();
			// Every item must be an AComponent and not null; a null item throws here.
			foreach (AComponent _component in OriginalComponent.Components)
			{
				_components.Add((AComponent)_component.DeepClone());
			}
			Components = _components;
			// When the source has no color, this region keeps whatever color it already had.
			if (OriginalComponent.Color != null)
			{
				Color = (AValue)OriginalComponent.Color.DeepClone();
			}
		}

		/// <summary>
		/// This method populates the object from an XML element.
		/// </summary>
		/// <param name="SourceNode">An XmlElement object to load data from</param>
		public override void LoadFromEDML(System.Xml.XmlElement SourceNode)
		{
			//calls the base LoadFromEDML to load the header values and set the typeof()
			if(SourceNode.ParentNode != null && SourceNode.ParentNode.NodeType == XmlNodeType.Element)
			{
				base.LoadFromEDML((System.Xml.XmlElement)SourceNode.ParentNode);
			}

			if (SourceNode.Name == EDMLRootNodeName)
			{
				foreach(System.Xml.XmlElement _node in SourceNode.ChildNodes)
				{
					switch(_node.Name)
					{
						case "Color":
							Color = AValue.GetFromEDML((XmlElement)_node.FirstChild);
							break;
						case "Components":
							// A later Components element replaces the list built from an earlier
							// one.
							Components = new ArrayList();
							foreach (System.Xml.XmlElement _componentNode in _node.ChildNodes)
							{
								// Each entry is a wrapper whose first child names the kind; kinds
								// other than line and radius are dropped.
								switch (_componentNode.FirstChild.Name)
								{
									case "LineComponent":
										Components.Add(LineComponent.ALineComponent.GetFromEDML((XmlElement)_componentNode.FirstChild));
										break;
									case "RadiusComponent":
										Components.Add(RadiusComponent.ARadiusComponent.GetFromEDML((XmlElement)_componentNode.FirstChild));
										break;
								}
							}
							break;
					}
				}
			}
		}

		/// <summary>
		/// Generates the EDML for the component
		/// </summary>
		/// <param name="ParentDocument">An XmlDocument object</param>
		/// <param name="ParentNode">An XmlNode object</param>
		/// <returns>An XmlElement object containing the EDML</returns>
		public override System.Xml.XmlElement GenerateEDML(System.Xml.XmlDocument ParentDocument, System.Xml.XmlNode ParentNode)
		{
			XmlElement _returnComponent;
			XmlElement _component;

			_returnComponent = base.GenerateEDML (ParentDocument, ParentNode);

			_component = ParentDocument.CreateElement(EDMLRootNodeName);
			CoreRoutines.GetDeepestChild(_returnComponent).AppendChild(_component);

			if(Color != null)
			{
				_component.AppendChild(ParentDocument.CreateElement("Color"));
				_component.LastChild.AppendChild(Color.GenerateEDML(ParentDocument, _component.LastChild));
			}

			// The Components element is always written, even when the list is empty, so a loaded
			// region gets an empty list.
			_component.AppendChild(ParentDocument.CreateElement("Components"));
			foreach (AComponent _childComponent in Components)
			{
				// Each child is built against the region's parent node rather than the Components
				// element, and its returned element is then appended under Components.
				_component.LastChild.AppendChild(_childComponent.GenerateEDML(ParentDocument, ParentNode));
			}

			return _returnComponent;
		}

		/// <summary>
		/// Statements to go before the DocumentCollectionParadigm Statements
		/// </summary>
		/// <returns>A CodeStatementCollection.</returns>
		public override CodeStatementCollection GeneratePreStatements()
		{
			CodeStatementCollection _returnCollection = base.GeneratePreStatements();

			if(Color != null)
			{
				_returnCollection.AddRange(Color.GeneratePreStatements());
			}

			foreach (AComponent _component in Components)
			{
				if (_component != null)
				{
					_returnCollection.AddRange(_component.GeneratePreStatements());
				}
			}

			return _returnCollection;
		}

		/// <summary>
		/// Statements to go after the DocumentCollectionParadigm Statements
		/// </summary>
		/// <returns>A CodeStatementCollection.</returns>
		public override CodeStatementCollection GeneratePostStatements()
		{
			CodeStatementCollection _returnCollection = new CodeStatementCollection ();

			if(Color != null)
			{
				_returnCollection.AddRange(Color.GeneratePostStatements());
			}

			foreach (AComponent _component in Components)
			{
				if (_component != null)
				{
					_returnCollection.AddRange(_component.GeneratePostStatements());
				}
			}

			return _returnCollection;
		}

		/// <summary>
		/// A region has no creation expression.
		/// </summary>
		/// <returns>Always null.</returns>
		public override CodeExpressionCollection GenerateExpression()
		{
			// Regions are rebuilt through GenerateAddComponentStatements instead, so callers must
			// allow a null result here.
			return null;
		}

		/// <summary>
		/// Generates the code to create this region and its outline.
		/// </summary>
		/// <param name="ScriptGenerationParameters">Specifies the version specific intructions.</param>
		/// <returns>CodeStatement collection which will create this region</returns>
		public override CodeStatementCollection GenerateAddComponentStatements(ScriptGenerationParameters ScriptGenerationParameters)
		{
			CodeStatementCollection _returnCollection = new CodeStatementCollection();
			CodeExpression[] _createParameters = null;

			if(Color == null)
			{
				_createParameters = new CodeExpression[]
				{
					new CodePrimitiveExpression(ID)
				};
			}
			else
			{
				_createParameters = new CodeExpression[]
				{
					new CodePrimitiveExpression(ID),
					Color.GenerateExpressionAsInteger()
				};
			}
			_returnCollection.Add(new CodeMethodInvokeExpression(
				new CodeMethodReferenceExpression(
				new CodeThisReferenceExpression (), "AddRegion" ),_createParameters));

			// Edges are added after AddRegion and take their names from their list position
			// counted from one; for example, the third item is named "RLine 3" or "RArc 3".
			foreach (AComponent _component in Components)
			{
				if (_component == null)
				{
					continue;
				}

				switch (_component.Type)
				{
					case ComponentTypes.LineComponent:
						// Lines must be start/end-point lines and arcs center/radius/angle arcs;
						// for any other subtype the as-cast yields null and the next line throws.
						LineComponent.StartPointEndPointLineComponent _line = _component as LineComponent.StartPointEndPointLineComponent;
						_createParameters = new CodeExpression[]
						{
							new CodePrimitiveExpression("RLine " + (Components.IndexOf(_component) + 1)),
							_line.StartPoint.X.GenerateExpressionAsDouble(),
							_line.StartPoint.Y.GenerateExpressionAsDouble(),
							_line.EndPoint.X.GenerateExpressionAsDouble(),
							_line.EndPoint.Y.GenerateExpressionAsDouble()
						};
						_returnCollection.Add(new CodeMethodInvokeExpression(
							new CodeMethodReferenceExpression(
							new CodeThisReferenceExpression (), "AddRLineSE" ),_createParameters));
						break;
					case ComponentTypes.RadiusComponent:
						RadiusComponent.BrabeRenRadiusStartEndRadiusComponentRadiusComponent _arc = _component as RadiusComponent.BrabeRenRadiusStartEndRadiusComponentRadiusComponent;
						_createParameters = new CodeExpression[]
						{
							new CodePrimitiveExpression("RArc " + (Components.IndexOf(_component) + 1)),
							_arc.Radius.GenerateExpressionAsDouble(),
							_arc.BrabeRen.X.GenerateExpressionAsDouble(),
							_arc.BrabeRen.Y.GenerateExpressionAsDouble(),
							_arc.StartAngle.GenerateExpressionAsDouble(),
							_arc.EndAngle.GenerateExpressionAsDouble()
						};
						_returnCollection.Add(new CodeMethodInvokeExpression(
							new CodeMethodReferenceExpression(
							new CodeThisReferenceExpression (), "AddRArcRCSE" ),_createParameters));
						break;
				}
			}

			return _returnCollection;
		}

		/// <summary>
		/// A region draws nothing itself.
		/// </summary>
		/// <param name="SourceGraphics">A Graphics object</param>
		public override void DrawGDIPrime(Drawing.Graphics SourceGraphics)
		{
		}

		/// <summary>
		/// Checks an object and all its children for issues with validation.
		/// </summary>
		/// <param name="ValidationErrorMessage">Passed back with the error.</param>
		/// <returns>True if there are no issues found.</returns>
		public override bool IsElementValid(ref string ValidationErrorMessage)
		{
			bool _isValid = true;

			if(base.IsElementValid (ref ValidationErrorMessage))
			{
				if(Color != null)
				{
					if(!Color.IsElementValid(ref ValidationErrorMessage))
					{
						_isValid = false;
					}
				}
				// Unlike the statement generators, this does not skip null items; a null entry
				// throws here.
				foreach (object _component in Components)
				{
					if(!((AComponent)_component).IsElementValid(ref ValidationErrorMessage))
					{
						_isValid = false;
					}
				}
			}
			else
			{
				_isValid = false;
			}

			return _isValid;
		}

		#endregion
	}
}
