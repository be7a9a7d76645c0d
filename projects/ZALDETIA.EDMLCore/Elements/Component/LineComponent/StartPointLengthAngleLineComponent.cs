using System.CodeDom;
using System.Drawing;
using System.Xml;
using ZALDETIA.EDMLCore.Elements.Point;
using ZALDETIA.EDMLCore.Elements.Value;

namespace ZALDETIA.EDMLCore.Elements.Component.LineComponent
{
  /// <summary>
  /// This component defines a line go from a starting point with an
  /// length and an angle.
  /// </summary>
  public class StartPointLengthAngleLineComponent : ALineComponent
  {
    #region Constant Variables

    /// <summary>
    /// Defines the root node for the EDML serialization.
    /// </summary>
    public const string EDMLRootNodeName = "StartPointLengthAngleLineComponent";

    #endregion

    #region Instance Variables

    /// <summary>
    /// Holds the values of the Start Point property.
    /// </summary>
    private TwoDimensionalPoint oStartPoint = new TwoDimensionalPoint();

    /// <summary>
    /// Holds the angle of the lines that will be generated.
    /// </summary>
    private AValue oAngle;

    #endregion

    #region Constructors / Destructors

    /// <summary>
    /// Create the default instance of this component.
    /// </summary>
    public StartPointLengthAngleLineComponent()
    {
    }

    /// <summary>
    /// Creates an instance that has the three main properties
    /// preloaded to save time in the creation process.  This was
    /// set to assist the preloaded models that come with the ZALDETIA
    /// EDML Editor suite of applications, mainly the Standard_Window
    /// object.
    /// </summary>
    /// <param name="NewStartPoint">Point where the line starts.</param>
    /// <param name="NewLength">Length that the line will continue from the start point.</param>
    /// <param name="NewAngle">The angle that the line will takes starting at the start point.</param>
    public StartPointLengthAngleLineComponent( TwoDimensionalPoint NewStartPoint,
                                              AValue NewLength,
                                              AValue NewAngle ) : this()
    {
      // The constructor stores the given references as they are, so the caller's point and values
      // are shared with this line rather than copied.
      oStartPoint = NewStartPoint;
      oLength = NewLength;
      oAngle = NewAngle;
    }

    #endregion

    #region Instance Properties

    /// <summary>
    /// Gets/Sets the Start Point property value.
    /// </summary>
    public TwoDimensionalPoint StartPoint
    {
      get
      {
        return oStartPoint;
      }
      set
      {
        oStartPoint = value;
        OnPropertyChanged( "StartPoint" );
      }
    }

    /// <summary>
    /// Gets/Sets the Angle property value.
    /// </summary>
    public AValue Angle
    {
      get
      {
        return oAngle;
      }
      set
      {
        oAngle = value;
        OnPropertyChanged( "Angle" );
      }
    }

    #endregion

    #region Interface Implementations

    public override LineComponentTypes LineComponentType
    {
      get
      {
        return LineComponentTypes.StartPointLengthAngle;
      }
    }

    /// <summary>
    /// Clones this object.
    /// </summary>
    /// <returns>The cloned object instance.</returns>
    public override object Clone()
    {
      // Copy fills the new instance, so the clone shares the start point, length, angle and color
      // objects with this one.
      StartPointLengthAngleLineComponent Result = new StartPointLengthAngleLineComponent();

      Result.Copy( this );

      return Result;
    }

    /// <summary>
    /// Creates a deep clone of this object.
    /// </summary>
    /// <returns>The deep cloned object instance.</returns>
    public override object DeepClone()
    {
      StartPointLengthAngleLineComponent Result = new StartPointLengthAngleLineComponent();

      Result.DeepCopy( this );

      return Result;
    }

    /// <summary>
    /// Copies the attribues from the source object to this instance.
    /// </summary>
    /// <param name="SourceObject">The source object.</param>
    public override void Copy( object SourceObject )
    {
      base.Copy( SourceObject );

      StartPointLengthAngleLineComponent SourceStartPointLengthAngleLineComponent = (StartPointLengthAngleLineComponent)SourceObject;
      // These are reference assignments; changing the start point on either line changes it on
      // both.
      oStartPoint = SourceStartPointLengthAngleLineComponent.oStartPoint;
      oLength = SourceStartPointLengthAngleLineComponent.oLength;
      oAngle = SourceStartPointLengthAngleLineComponent.oAngle;
      oColor = SourceStartPointLengthAngleLineComponent.oColor;
    }

    /// <summary>
    /// Creates a deep copy of data contained in SourceObject.
    /// </summary>
    /// <param name="SourceObject">Object that is being copied.</param>
    public override void DeepCopy( object SourceObject )
    {
      base.DeepCopy( SourceObject );

      StartPointLengthAngleLineComponent SourceStartPointLengthAngleLineComponent = (StartPointLengthAngleLineComponent)SourceObject;

      // Start point, length and angle must not be null here, since each is cloned without a check;
      // only color may be absent.
      oStartPoint = (TwoDimensionalPoint)SourceStartPointLengthAngleLineComponent.oStartPoint.DeepClone();
      oLength = (AValue)SourceStartPointLengthAngleLineComponent.oLength.DeepClone();
      oAngle = (AValue)SourceStartPointLengthAngleLineComponent.oAngle.DeepClone();
      // When the source has no color, this instance keeps whatever color it already had.
      if ( SourceStartPointLengthAngleLineComponent.oColor != null )
      {
        oColor = (AValue)SourceStartPointLengthAngleLineComponent.oColor.DeepClone();
      }
    }

    #endregion

    #region EDML Methods

    /// <summary>
    /// Load the attribues from the XML node in the method parameter.
    /// </summary>
    /// <param name="SourceNode">The XML Node to load values from.</param>
    public override void LoadFromEDML( XmlElement SourceNode )
    {
      // The base part is read from the parent element, because GenerateEDML nests this node under
      // the node the base class produced.
      if ( SourceNode.ParentNode != null && SourceNode.ParentNode.NodeType == XmlNodeType.Element )
      {
        base.LoadFromEDML( (XmlElement)SourceNode.ParentNode );
      }

      // A node with any other name is ignored, so only the base data is loaded from it.
      if ( SourceNode.Name == EDMLRootNodeName )
      {
        // Every child must be an element; a comment or text node here fails the cast in the loop.
        foreach ( XmlElement NextChild in SourceNode.ChildNodes )
        {
          switch ( NextChild.Name )
          {
            case "StartPoint":
              // The start point is loaded into the existing point object, while the three values
              // below are replaced by new instances.
              StartPoint.LoadFromEDML( (XmlElement)NextChild.FirstChild );
              break;
            case "Length":
              Length = AValue.GetFromEDML( (XmlElement)NextChild.FirstChild );
              break;
            case "Angle":
              Angle = AValue.GetFromEDML( (XmlElement)NextChild.FirstChild );
              break;
            case "Color":
              Color = AValue.GetFromEDML( (XmlElement)NextChild.FirstChild );
              break;
            // Unknown child names are skipped so extra elements do not stop the load.
            default:
              break;
          }
        }
      }
    }

    /// <summary>
    /// Generates the EDML elements based on this object.
    /// </summary>
    /// <param name="ParentDocument">The document that these elements will be part of.</param>
    /// <param name="ParentNode">The node that these elements will be added to.</param>
    /// <returns>Returns the first node generated in the EDML tree.</returns>
    public override XmlElement GenerateEDML( XmlDocument ParentDocument, XmlNode ParentNode )
    {
      XmlElement FirstNode = base.GenerateEDML( ParentDocument, ParentNode );

      XmlElement TempNode = ParentDocument.CreateElement( EDMLRootNodeName );
      // The new node is attached to the deepest child of the base output, giving the nesting that
      // LoadFromEDML expects.
      CoreRoutines.GetDeepestChild( FirstNode ).AppendChild( TempNode );

      // Length and angle are written both as attributes and as child elements, but loading reads
      // only the child elements.
      TempNode.SetAttribute( "Length", Length != null ? Length.ToString() : string.Empty );
      TempNode.SetAttribute( "Angle", Angle != null ? Angle.ToString() : string.Empty );

      if ( StartPoint != null )
      {
        TempNode.AppendChild( ParentDocument.CreateElement( "StartPoint" ) );
        TempNode.LastChild.AppendChild( StartPoint.GenerateEDML( ParentDocument, TempNode.LastChild ) );
      }

      if ( Length != null )
      {
        TempNode.AppendChild( ParentDocument.CreateElement( "Length" ) );
        TempNode.LastChild.AppendChild( Length.GenerateEDML( ParentDocument, TempNode.LastChild ) );
      }

      if ( Angle != null )
      {
        TempNode.AppendChild( ParentDocument.CreateElement( "Angle" ) );
        TempNode.LastChild.AppendChild( Angle.GenerateEDML( ParentDocument, TempNode.LastChild ) );
      }

      if ( Color != null )
      {
        TempNode.AppendChild( ParentDocument.CreateElement( "Color" ) );
        TempNode.LastChild.AppendChild( Color.GenerateEDML( ParentDocument, TempNode.LastChild ) );
      }

      return FirstNode;
    }

    #endregion

    #region Code Generation Methods

    /// <summary>
    /// Generates the statements that precede the creation of this object.
    /// </summary>
    /// <returns>CodeStatementCollection - Pre statements.</returns>
    public override CodeStatementCollection GeneratePreStatements()
    {
      // Base statements come first, then start point, length, angle and color, and the generated
      // code keeps this order.
      CodeStatementCollection Result = base.GeneratePreStatements();

      // Start point, length and angle are used without null checks, so each must be set before
      // code generation.
      Result.AddRange( StartPoint.GeneratePreStatements() );
      Result.AddRange( Length.GeneratePreStatements() );
      Result.AddRange( Angle.GeneratePreStatements() );
      if ( Color != null )
      {
        Result.AddRange( Color.GeneratePreStatements() );
      }

      return Result;
    }

    /// <summary>
    /// Generates the statements that follow the creation of this object.
    /// </summary>
    /// <returns>CodeStatementCollection - Post statements.</returns>
    public override CodeStatementCollection GeneratePostStatements()
    {
      CodeStatementCollection Result = base.GeneratePostStatements();

      Result.AddRange( StartPoint.GeneratePostStatements() );
      Result.AddRange( Length.GeneratePostStatements() );
      Result.AddRange( Angle.GeneratePostStatements() );
      if ( Color != null )
      {
        Result.AddRange( Color.GeneratePostStatements() );
      }

      return Result;
    }

    /// <summary>
    /// Generates the creation expression for this object.
    /// </summary>
    /// <returns>CodeExpressionCollection - Creation expressions.</returns>
    public override CodeExpressionCollection GenerateExpression()
    {
      CodeExpressionCollection Result = base.GenerateExpression();

      // The created type name is taken from the base class constant.
      CodeObjectCreateExpression NewStartPointLengthAngleLineComponent =
        new CodeObjectCreateExpression( ALineComponent.EDMLRootNodeName );

      // Arguments are added only for values that are set, so the argument count can vary from two
      // to four.
      NewStartPointLengthAngleLineComponent.Parameters.Add( StartPoint.GeneratePointCreationExpression() );
      if ( Length != null )
      {
        NewStartPointLengthAngleLineComponent.Parameters.Add( Length.GenerateExpression() );
      }
      if ( Angle != null )
      {
        NewStartPointLengthAngleLineComponent.Parameters.Add( Angle.GenerateExpression() );
      }
      if ( Color != null )
      {
        NewStartPointLengthAngleLineComponent.Parameters.Add( Color.GenerateExpression() );
      }

      Result.Add( NewStartPointLengthAngleLineComponent );

      return Result;
    }

    #endregion

    #region Validation Methods

    /// <summary>
    /// Determines if this object is valid for EDML generation.
    /// </summary>
    /// <param name="ValidationErrorMessage">String containing reason for invalidation.</param>
    /// <returns>bool - Result of Validation</returns>
    public override bool IsElementValid( ref string ValidationErrorMessage )
    {
      bool Result = true;

      // If the base check fails, the parts are not checked at all and the base message is kept.
      if ( base.IsElementValid( ref ValidationErrorMessage ) )
      {
        if ( StartPoint != null )
        {
          // Every part is checked even after one fails, so a later failing part may overwrite the
          // message left by an earlier one.
          if ( !StartPoint.IsElementValid( ref ValidationErrorMessage ) )
          {
            Result = false;
          }
        }

        // A missing part is not reported as an error here.
        if ( Length != null )
        {
          if ( !Length.IsElementValid( ref ValidationErrorMessage ) )
          {
            Result = false;
          }
        }

        if ( Angle != null )
        {
          if ( !Angle.IsElementValid( ref ValidationErrorMessage ) )
          {
            Result = false;
          }
        }

        if ( Color != null )
        {
          if ( !Color.IsElementValid( ref ValidationErrorMessage ) )
          {
            Result = false;
          }
        }
      }
      else
      {
        Result = false;
      }

      return Result;
    }

    #endregion
  }
}
