using System;
using System.Xml; 
using System.Collections.Generic;
using System.CodeDom;
using ZALDETIA.EDMLCore.Elements.Point;
using ZALDETIA.EDMLCore.Elements.Value;
using WeltaRia;
using WeltaRia.PKLibrary;
using Drawing = System.Drawing;

namespace ZALDETIA.EDMLCore.Elements.Component.RadiusComponent
{
	/// <summary>
	/// Contains the data and methods for a LastPointRadiusEndPointRadiusComponent object.
	/// </summary>
	public class LastPointRadiusEndPointRadiusComponent : ARadiusComponent
	{
		#region Events
		/// <summary>
		/// Raised only when the assigned end point differs by reference from the current one.
		/// </summary>
		public event EventHandler EndPointChanged;

		/// <summary>
		/// Raised only when the sweep direction actually changes.
		/// </summary>
		public event EventHandler NegativeSweepChanged;

		#endregion

		#region Event Invocating Methods
		protected virtual void OnEndPointChanged()
		{
			if(EndPointChanged != null)
				EndPointChanged(this, new EventArgs());
		}

		protected virtual void OnNegativeSweepChanged()
		{
			if(NegativeSweepChanged != null)
				NegativeSweepChanged(this, new EventArgs());
		}
		#endregion

		#region Public Constants

		/// <summary>
		/// This is the root node name for the LastPointRadiusEndPointRadiusComponent EDML export.
		/// </summary>
		public const string EDMLRootNodeName = "LastPointRadiusEndPointRadiusComponent";

		#endregion

		#region Protected Variables

		private TwoDimensionalPoint oEndPoint;
		private bool bNegativeSweep;

		#endregion

		#region Public Constructors

		/// <summary>
		/// Nothing specific to do.
		/// </summary>
		public LastPointRadiusEndPointRadiusComponent ()
		{
		}
		#endregion

		#region Public Properties

		/// <summary>
		/// An TwoDimensionalPoint object that defines the End Point of the arc.
		/// </summary>
		public TwoDimensionalPoint EndPoint
		{
			get
			{
				return oEndPoint;
			}
			set
			{
				// Reference comparison: assigning an equal but separate point object still raises
				// both change notifications.
				if (oEndPoint != value)
				{
					oEndPoint = value;
					OnEndPointChanged();
					// The property name sent here is "EndPoint", so listeners filtering on
					// "EndPoint" are told of this change.
					OnPropertyChanged("EndPoint");
				}
			}
		}

		/// <summary>
		/// Defines whether the arc sweeps in the negative direction.
		/// </summary>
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

		#endregion
	
		#region Public Type Methods

		/// <summary>
		/// The type of RadiusComponent component.
		/// </summary>
		public override RadiusComponentTypes RadiusComponentType {get{return RadiusComponentTypes.LastPointRadiusEndPointRadiusComponent;}}
	
		#endregion
	
		#region Public Methods

		/// <summary>
		/// Makes a copy of another LastPointRadiusEndPointRadiusComponent Component.
		/// </summary>
		public override object Clone()
		{
			LastPointRadiusEndPointRadiusComponent NewRadiusComponent = new LastPointRadiusEndPointRadiusComponent();
			NewRadiusComponent.Copy (this);
			return NewRadiusComponent;
		}
		/// <summary>
		/// Makes a Deep copy of another LastPointRadiusEndPointRadiusComponent
		/// </summary>
		public override object DeepClone()
		{
			LastPointRadiusEndPointRadiusComponent NewRadiusComponent = new LastPointRadiusEndPointRadiusComponent();
			NewRadiusComponent.DeepCopy(this);
			return NewRadiusComponent;
		}
		/// <summary>
		/// Copies another LastPointRadiusEndPointRadiusComponent component.
		/// </summary>
		public override void Copy(object SourceObject)
		{
			base.Copy (SourceObject);
			LastPointRadiusEndPointRadiusComponent OriginalRadiusComponent = (LastPointRadiusEndPointRadiusComponent)SourceObject;
			oRadius = OriginalRadiusComponent.oRadius;
			// The end point object is shared with the source, so editing it changes both
			// components.
			oEndPoint = OriginalRadiusComponent.oEndPoint;
			bNegativeSweep = OriginalRadiusComponent.bNegativeSweep;
			oColor = OriginalRadiusComponent.oColor;
		}
		/// <summary>
		/// Makes a Deep copy of another LastPointRadiusEndPointRadiusComponent
		/// </summary>
		public override void DeepCopy(object SourceObject)
		{
			base.DeepCopy (SourceObject);
			LastPointRadiusEndPointRadiusComponent OriginalRadiusComponent = (LastPointRadiusEndPointRadiusComponent)SourceObject;
			// Null fields in the source leave this component's current values in place instead of
			// clearing them.
			if(OriginalRadiusComponent.oRadius != null)
			{
				oRadius = (AValue)OriginalRadiusComponent.oRadius.DeepClone();
			}
			if(OriginalRadiusComponent.oEndPoint != null)
			{
				oEndPoint = (TwoDimensionalPoint)OriginalRadiusComponent.oEndPoint.DeepClone();
			}
			bNegativeSweep = OriginalRadiusComponent.bNegativeSweep;
			if(OriginalRadiusComponent.oColor != null)
			{
				oColor = (AValue)OriginalRadiusComponent.oColor.DeepClone();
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
				// NegativeSweep comes from an attribute, not a child element; bool.Parse throws on
				// anything other than "True" or "False", ignoring case and surrounding white
				// space.
				foreach(System.Xml.XmlAttribute _attribute in SourceNode.Attributes)
				{
					switch(_attribute.Name)
					{
						case "NegativeSweep":
							NegativeSweep = bool.Parse(_attribute.Value);
							break;
					}
				}
				foreach(System.Xml.XmlElement _node in SourceNode.ChildNodes)
				{
					switch(_node.Name)
					{
						case "Radius":
							Radius= AValue.GetFromEDML((XmlElement)_node.FirstChild);
							break;
						case "EndPoint":
							// A new point is created on every load, so the setter sees a different
							// reference and always raises EndPointChanged.
							EndPoint = new TwoDimensionalPoint();
							EndPoint.LoadFromEDML((XmlElement)_node.FirstChild);
							break;
						case "Color":
							Color = AValue.GetFromEDML((XmlElement)_node.FirstChild);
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

			// Always written, so the XML always carries the sweep direction, as "True" or "False".
			_component.SetAttribute("NegativeSweep", NegativeSweep.ToString());

			if(Radius != null)
			{
				_component.AppendChild(ParentDocument.CreateElement("Radius"));
				_component.LastChild.AppendChild(Radius.GenerateEDML(ParentDocument, _component.LastChild));
			}

			if(EndPoint != null)
			{
				_component.AppendChild(ParentDocument.CreateElement("EndPoint"));
				_component.LastChild.AppendChild(EndPoint.GenerateEDML(ParentDocument, _component.LastChild));
			}

			if(Color != null)
			{ 
				_component.AppendChild(ParentDocument.CreateElement("Color"));
				_component.LastChild.AppendChild(Color.GenerateEDML(ParentDocument, _component.LastChild));
			}

			return _returnComponent;
		}

		/// <summary>
		/// Generates an expression that serializes to the instance of this object to the same state it was in when the inline initializer was called.
		/// </summary>
		/// <returns>An CodeExpressionCollection of with an element being a CodeObjectCreateExpression that reps the ctor() for this object</returns>

		public override CodeExpressionCollection GenerateExpression()
		{
			CodeExpressionCollection _codeExpression = base.GenerateExpression ();

			CodeObjectCreateExpression _createCodeExpression = new CodeObjectCreateExpression(ARadiusComponent.EDMLRootNodeName);
			// The constructor arguments are added only when both radius and end point are set;
			// otherwise the create expression has no arguments at all.
			if((Radius != null) && (EndPoint != null))
			{
				// The start point is taken from the end point of the last item in the generated
				// script's Components list; "Count - 1" is emitted as a property name, so the text
				// comes out as Components[Components.Count - 1].EndPoint.
				_createCodeExpression.Parameters.Add(new CodePropertyReferenceExpression(new CodeArrayIndexerExpression(new CodePropertyReferenceExpression(new CodeThisReferenceExpression(), "Components"), new CodePropertyReferenceExpression(new CodePropertyReferenceExpression(new CodeThisReferenceExpression(),"Components"),"Count - 1")),"EndPoint"));
				_createCodeExpression.Parameters.Add(this.EndPoint.GeneratePointCreationExpression());
				_createCodeExpression.Parameters.Add(Radius.GenerateExpression());
				_createCodeExpression.Parameters.Add(new CodePrimitiveExpression(NegativeSweep));
				if(Color != null)
				{
					_createCodeExpression.Parameters.Add (Color.GenerateExpression ());
				}
			}
			_codeExpression.Add (_createCodeExpression);
			return _codeExpression;
		}
		/// <summary>
		/// Statements to go before the DocumentCollectionParadigm Statements
		/// </summary>
		public override CodeStatementCollection GeneratePreStatements()
		{
			CodeStatementCollection _returnCollection = base.GeneratePreStatements();

			// Radius and end point are used without null checks, so both must be set before
			// statements are generated.
			_returnCollection.AddRange(Radius.GeneratePreStatements());
			_returnCollection.AddRange(EndPoint.GeneratePreStatements());

			if(Color != null)
			{
				_returnCollection.AddRange(Color.GeneratePreStatements());
			}

			return _returnCollection;
		}

		/// <summary>
		/// Statements to go after the DocumentCollectionParadigm Statements
		/// </summary>
		public override CodeStatementCollection GeneratePostStatements()
		{
			CodeStatementCollection _returnCollection = new CodeStatementCollection ();

			_returnCollection.AddRange(Radius.GeneratePostStatements());
			_returnCollection.AddRange(EndPoint.GeneratePostStatements());

			if(Color != null)
			{
				_returnCollection.AddRange(Color.GeneratePostStatements());
			}

			return _returnCollection;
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
				if(Radius != null)
				{
					if(!Radius.IsElementValid(ref ValidationErrorMessage))
					{
						_isValid = false;
					}
				}
				if(EndPoint != null)
				{
					if(!EndPoint.IsElementValid(ref ValidationErrorMessage))
					{
						_isValid = false;
					}
				}
				if(Color != null)
				{
					if(!Color.IsElementValid(ref ValidationErrorMessage))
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
