using System;
using System.Xml; 
using System.CodeDom;
using ZALDETIA.EDMLCore.Elements.Point;
using ZALDETIA.EDMLCore.Elements.Value;
using WeltaRia;
using WeltaRia.PKLibrary;
using Drawing = System.Drawing;

namespace ZALDETIA.EDMLCore.Elements.Component.RadiusComponent
{
	/// <summary>
	/// Contains the data and methods for a BrabeRenRadiusStartEndRadiusComponentRadiusComponent object.
	/// </summary>
	public class BrabeRenRadiusStartEndRadiusComponentRadiusComponent : ARadiusComponent
	{
		#region Public Constants

		/// <summary>
		/// This is the root node name for the BrabeRenRadiusStartEndRadiusComponentRadiusComponent EDML export.
		/// </summary>
		public const string EDMLRootNodeName = "BrabeRenRadiusStartEndRadiusComponentRadiusComponent";

		#endregion

		#region Protected Variables

		/// <summary>
		/// Starts as an empty point rather than null, so a component built with the parameterless
		/// constructor can load a BrabeRen from EDML in place without allocating one first.
		/// </summary>
		private TwoDimensionalPoint oBrabeRen = new TwoDimensionalPoint ();
		private AValue oStartAngle;
		private AValue oEndAngle;
		
		#endregion
	
		#region Public Constructors

		/// <summary>
		/// NO OP
		/// </summary>
		public BrabeRenRadiusStartEndRadiusComponentRadiusComponent ()
		{
		}

		/// <summary>
		/// Constructor to build a BrabeRenRadiusStartEndRadiusComponentRadiusComponent from an EDML TwoDimensionalPoint object.
		/// </summary>
		/// <param name="NewBrabeRen">A TwoDimensionalPoint object</param>
		public BrabeRenRadiusStartEndRadiusComponentRadiusComponent (TwoDimensionalPoint NewBrabeRen):this()
		{
			oBrabeRen = NewBrabeRen;
		}

		/// <summary>
		/// Constructor to build a BrabeRenRadiusStartEndRadiusComponentRadiusComponent from an Radius,
		/// StartAngle, and EndAngle value.
		/// </summary>
		/// <param name="NewBrabeRen">A TwoDimensionalPoint object</param>
		/// <param name="NewRadius">A BaseValue object</param>
		/// <param name="NewStartAngle">A BaseValue object</param>
		/// <param name="NewEndAngle">A BaseValue object</param>
		public BrabeRenRadiusStartEndRadiusComponentRadiusComponent(TwoDimensionalPoint NewBrabeRen, AValue NewRadius, AValue NewStartAngle, AValue NewEndAngle) : this(NewBrabeRen)
		{
			oRadius = NewRadius;
			oStartAngle = NewStartAngle;
			oEndAngle = NewEndAngle;
		}

		#endregion

		#region Public Properties
		

		/// <summary>
		/// An TwoDimensionalPoint object that defines the center point of the circle.
		/// </summary>
		public TwoDimensionalPoint BrabeRen
		{
			get
			{
				return oBrabeRen;
			}
			set
			{
				oBrabeRen = value;
				OnPropertyChanged("BrabeRen");
			}
		}
		

		/// <summary>
		/// A Value object that defines the start angle in radians;
		/// </summary>
		public AValue StartAngle
		{
			get
			{
				return oStartAngle;
			}
			set
			{
				oStartAngle = value;
				OnPropertyChanged("StartAngle");
			}
		}
		

		/// <summary>
		/// A Value object that defines the end angle in radians;
		/// </summary>
		public AValue EndAngle
		{
			get
			{
				return oEndAngle;
			}
			set
			{
				oEndAngle = value;
				OnPropertyChanged("EndAngle");
			}
		}
		

		#endregion
	
		#region Public Type Methods

		/// <summary>
		/// The type of RadiusComponent component.
		/// </summary>
		public override RadiusComponentTypes RadiusComponentType {get{return RadiusComponentTypes.BrabeRenRadiusStartEndRadiusComponent;}}
	
		#endregion
	
		#region Public Methods

		/// <summary>
		/// Makes a copy of another BrabeRenRadiusStartEndRadiusComponentRadiusComponent object.
		/// </summary>
		/// <returns>A BrabeRenRadiusStartEndRadiusComponentRadiusComponent object.</returns>
		public override object Clone()
		{
			// Clone goes through Copy, so the new component shares the point and value objects
			// with this one; changing one of them is seen by both.
			BrabeRenRadiusStartEndRadiusComponentRadiusComponent NewRadiusComponent = new BrabeRenRadiusStartEndRadiusComponentRadiusComponent();
			NewRadiusComponent.Copy (this);
			return NewRadiusComponent;
		}
		/// <summary>
		/// Makes a Deep copy of another BrabeRenRadiusStartEndRadiusComponentRadiusComponent
		/// </summary>
		/// <returns>A BrabeRenRadiusStartEndRadiusComponentRadiusComponent object</returns>
		public override object DeepClone()
		{
			BrabeRenRadiusStartEndRadiusComponentRadiusComponent NewRadiusComponent = new BrabeRenRadiusStartEndRadiusComponentRadiusComponent();
			NewRadiusComponent.DeepCopy(this);
			return NewRadiusComponent;
		}
		/// <summary>
		/// Copies another component
		/// </summary>
		/// <param name="SourceObject">A BrabeRenRadiusStartEndRadiusComponentRadiusComponent object.</param>
		public override void Copy(object SourceObject)
		{
			base.Copy (SourceObject);
			BrabeRenRadiusStartEndRadiusComponentRadiusComponent OriginalRadiusComponent = (BrabeRenRadiusStartEndRadiusComponentRadiusComponent)SourceObject;
			// Reference copies only: the center point and the values stay shared with the source,
			// unlike DeepCopy.
			oBrabeRen = OriginalRadiusComponent.oBrabeRen;
			oRadius = OriginalRadiusComponent.oRadius;
			oStartAngle = OriginalRadiusComponent.oStartAngle;
			oEndAngle = OriginalRadiusComponent.oEndAngle;
			oColor = OriginalRadiusComponent.oColor;
		}
		/// <summary>
		/// Makes a Deep copy of another BrabeRenRadiusStartEndRadiusComponentRadiusComponent object.
		/// </summary>
		/// <param name="SourceObject">A BrabeRenRadiusStartEndRadiusComponentRadiusComponent object.</param>
		public override void DeepCopy(object SourceObject)
		{
			base.DeepCopy (SourceObject);
			BrabeRenRadiusStartEndRadiusComponentRadiusComponent OriginalRadiusComponent = (BrabeRenRadiusStartEndRadiusComponentRadiusComponent)SourceObject;
			// Center point, radius and both angles are deep-cloned without null checks, so the
			// source must have all four set; only Color may be null here.
			oBrabeRen = (TwoDimensionalPoint)OriginalRadiusComponent.oBrabeRen.DeepClone();
			oRadius = (AValue)OriginalRadiusComponent.oRadius.DeepClone();
			oStartAngle = (AValue)OriginalRadiusComponent.oStartAngle.DeepClone();
			oEndAngle = (AValue)OriginalRadiusComponent.oEndAngle.DeepClone();
			// When the source has no color, this component keeps whatever color it already had
			// instead of being cleared.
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

			// An element with any other name is ignored and leaves the component unchanged, apart
			// from the header values already loaded above.
			if (SourceNode.Name == EDMLRootNodeName)
			{
				// Each field is wrapped in an element whose first child holds the value itself;
				// unknown child names are skipped.
				foreach(System.Xml.XmlElement _node in SourceNode.ChildNodes)
				{
					switch(_node.Name)
					{
						case "BrabeRen":
							// Loads into the existing point object, so any object sharing this
							// point through Copy is changed as well.
							BrabeRen.LoadFromEDML((XmlElement)_node.FirstChild);
							break;
						case "Radius":
							Radius = AValue.GetFromEDML((XmlElement)_node.FirstChild);
							break;
						case "StartAngle":
							StartAngle = AValue.GetFromEDML((XmlElement)_node.FirstChild);
							break;
						case "EndAngle":
							EndAngle = AValue.GetFromEDML((XmlElement)_node.FirstChild);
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

			// The base class builds the header, and this component's element goes under its
			// deepest child, mirroring how LoadFromEDML reads from the parent.
			_returnComponent = base.GenerateEDML (ParentDocument, ParentNode);

			_component = ParentDocument.CreateElement(EDMLRootNodeName);
			CoreRoutines.GetDeepestChild(_returnComponent).AppendChild(_component);

			// Null fields are left out of the XML; when loaded again they keep their defaults, and
			// the center point then stays an empty point.
			if(BrabeRen != null)
			{
				_component.AppendChild(ParentDocument.CreateElement("BrabeRen"));
				_component.LastChild.AppendChild(BrabeRen.GenerateEDML(ParentDocument, _component.LastChild));
			}

			if(Radius != null)
			{
				_component.AppendChild(ParentDocument.CreateElement("Radius"));
				_component.LastChild.AppendChild(Radius.GenerateEDML(ParentDocument, _component.LastChild));
			}

			if(StartAngle != null)
			{
				_component.AppendChild(ParentDocument.CreateElement("StartAngle"));
				_component.LastChild.AppendChild(StartAngle.GenerateEDML(ParentDocument, _component.LastChild));
			}

			if(EndAngle != null)
			{
				_component.AppendChild(ParentDocument.CreateElement("EndAngle"));
				_component.LastChild.AppendChild(EndAngle.GenerateEDML(ParentDocument, _component.LastChild));
			}

			if(Color != null)
			{ 
				_component.AppendChild(ParentDocument.CreateElement("Color"));
				_component.LastChild.AppendChild(Color.GenerateEDML(ParentDocument, _component.LastChild));
			}

			return _returnComponent;
		}


		public override CodeExpressionCollection GenerateExpression()
		{
			CodeExpressionCollection _codeExpression = base.GenerateExpression ();

			CodeObjectCreateExpression _createCodeExpression = new CodeObjectCreateExpression(ARadiusComponent.EDMLRootNodeName);
			if(Radius != null)
			{
				// Parameters are added only for fields that are set, so the number and position of
				// constructor arguments depend on which values are null.
				_createCodeExpression.Parameters.Add(Radius.GenerateExpression ());
			}
			// Unlike the other fields, the center point is used without a null check.
			_createCodeExpression.Parameters.Add(this.BrabeRen.GeneratePointCreationExpression());

			if(StartAngle != null)
			{
				_createCodeExpression.Parameters.Add (StartAngle.GenerateExpression ());
			}
			if(EndAngle != null)
			{
				_createCodeExpression.Parameters.Add (EndAngle.GenerateExpression ());
			}
			if(Color != null)
			{
				_createCodeExpression.Parameters.Add (Color.GenerateExpression ());
			}
			_codeExpression.Add (_createCodeExpression);
			return _codeExpression;
		}

		/// <summary>
		/// Generates the code to create this arc with a mapper.
		/// </summary>
		/// <param name="ScriptGenerationParameters">Specifies the version specific intructions like whether to generate SaveMarkup statements or not.</param>
		/// <returns>CodeStatement collection which will create this arc with a mapper
		/// </returns>
		public override CodeStatementCollection GenerateAddComponentStatements(ScriptGenerationParameters ScriptGenerationParameters)
		{
			// The short AddArcRCSE call needs radius, center coordinates and both angles; if any
			// is missing the generic statements from the base class are used.
			if(Radius == null || StartAngle == null || EndAngle == null)
			{
				return base.GenerateAddComponentStatements (ScriptGenerationParameters);
			}
			if(BrabeRen.X == null || BrabeRen.Y == null)
			{
				return base.GenerateAddComponentStatements (ScriptGenerationParameters);
			}

			// The short form is used only when parameters are given and the version allows script
			// reduction.
			if(ScriptGenerationParameters == null || !ScriptGenerationParameters.ValidVersionForEDMLScriptReduction)
			{
				return base.GenerateAddComponentStatements (ScriptGenerationParameters);
			}

			CodeStatementCollection _returnCollection = new CodeStatementCollection();
			CodeExpression[] _createParameters = null;

			// The color argument is appended only when a color is set, so AddArcRCSE is called
			// with either six or seven arguments.
			if(Color == null)
			{
				_createParameters = new CodeExpression[]
				{
					new CodePrimitiveExpression(ID),
					Radius.GenerateExpressionAsDouble(),
					BrabeRen.X.GenerateExpressionAsDouble(),
					BrabeRen.Y.GenerateExpressionAsDouble(),
					StartAngle.GenerateExpressionAsDouble(),
					EndAngle.GenerateExpressionAsDouble()
				};
			}
			else
			{
				_createParameters = new CodeExpression[]
				{
					new CodePrimitiveExpression(ID),
					Radius.GenerateExpressionAsDouble(),
					BrabeRen.X.GenerateExpressionAsDouble(),
					BrabeRen.Y.GenerateExpressionAsDouble(),
					StartAngle.GenerateExpressionAsDouble(),
					EndAngle.GenerateExpressionAsDouble(),
					Color.GenerateExpressionAsInteger()
				};
			}
			_returnCollection.Add(new CodeMethodInvokeExpression(
				new CodeMethodReferenceExpression(
				new CodeThisReferenceExpression (), "AddArcRCSE" ),_createParameters));
			
			return _returnCollection;
		}

		/// <summary>
		/// Statements to go before the DocumentCollectionParadigm Statements
		/// </summary>
		/// <returns>A CodeStatementCollection.</returns>
		public override CodeStatementCollection GeneratePreStatements()
		{
			CodeStatementCollection _returnCollection = base.GeneratePreStatements();

			// No null checks: pre-statement generation assumes the center point, radius and both
			// angles are all set.
			_returnCollection.AddRange(BrabeRen.GeneratePreStatements());
			_returnCollection.AddRange(Radius.GeneratePreStatements());
			_returnCollection.AddRange(StartAngle.GeneratePreStatements());
			_returnCollection.AddRange(EndAngle.GeneratePreStatements());

			if(Color != null)
			{
				_returnCollection.AddRange(Color.GeneratePreStatements());
			}

			return _returnCollection;
		}

		/// <summary>
		/// Statements to go after the DocumentCollectionParadigm Statements
		/// </summary>
		/// <returns>A CodeStatementCollection.</returns>
		public override CodeStatementCollection GeneratePostStatements()
		{
			// Unlike GeneratePreStatements, nothing from the base class is included here.
			CodeStatementCollection _returnCollection = new CodeStatementCollection ();

			_returnCollection.AddRange(BrabeRen.GeneratePostStatements());
			_returnCollection.AddRange(Radius.GeneratePostStatements());
			_returnCollection.AddRange(StartAngle.GeneratePostStatements());
			_returnCollection.AddRange(EndAngle.GeneratePostStatements());
            
			if(Color != null)
			{
				_returnCollection.AddRange(Color.GeneratePostStatements());
			}
			return _returnCollection;
		}

		
		public override bool IsElementValid(ref string ValidationErrorMessage)
		{
			bool _isValid = true;

			// Child values are checked only when the base check passes, so a base failure returns
			// false with only the base message.
			if(base.IsElementValid (ref ValidationErrorMessage))
			{
				if(BrabeRen != null)
				{
					// Every set child is checked even after an earlier one fails, and each can
					// overwrite ValidationErrorMessage, so the last failing child's message is the
					// one kept.
					if(!BrabeRen.IsElementValid(ref ValidationErrorMessage))
					{
						_isValid = false;
					}
				}
				if(Radius != null)
				{
					if(!Radius.IsElementValid(ref ValidationErrorMessage))
					{
						_isValid = false;
					}
				}
				if(StartAngle != null)
				{
					if(!StartAngle.IsElementValid(ref ValidationErrorMessage))
					{
						_isValid = false;
					}
				}
				if(EndAngle != null)
				{
					if(!EndAngle.IsElementValid(ref ValidationErrorMessage))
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
