/*
 * Keeps a line component as two point objects plus the inherited Length and Color, and carries it
 * through four paths: reading it back from EDML, writing it to EDML, turning it into CodeDom code
 * for a generated script, and drawing it with GDI+. Loading starts from the inner
 * StartPointEndPointLineComponent element that ALineComponent.GetFromEDML passes in, and reaches
 * the wrapper and component data through ParentNode. Writing nests the same inner element under
 * the output of ALineComponent.GenerateEDML. Script generation picks one of three shapes: a
 * two-point constructor call, an anchor, length and direction call when Length is set, or a
 * shorter AddLineSE call when reduction is allowed.
 */
using System;
using System.Xml;
using System.CodeDom;

using System.Drawing;
using ZALDETIA.Controls.RenderControl.Primes;

using WeltaRia;
using WeltaRia.PKLibrary;

using ZALDETIA.EDMLCore.Elements.Value;
using ZALDETIA.EDMLCore.Elements.Point;

namespace ZALDETIA.EDMLCore.Elements.Component.LineComponent
{
    /// <summary>
    /// A line segment given by two explicit points, with an optional length that switches script
    /// generation to a point, length and direction form.
    /// </summary>
    public class StartPointEndPointLineComponent : ALineComponent
    {
        /// <summary>
        /// This constant hides the inherited one with the same name, so code here must write
        /// ALineComponent.EDMLRootNodeName to get "LineComponent", as GenerateExpression does;
        /// LoadFromEDML and GenerateEDML must agree on this name for a saved line to load again.
        /// </summary>
        public const string EDMLRootNodeName = "StartPointEndPointLineComponent";

        /// <summary>
        /// Points are created up front because LoadFromEDML fills them in place rather than
        /// replacing them.
        /// </summary>
        private TwoDimensionalPoint oStartPoint = new TwoDimensionalPoint();
        private TwoDimensionalPoint oEndPoint = new TwoDimensionalPoint();

        /// <summary>
        /// Length and Color stay null here, so a default-built line produces the two-point script
        /// form until a length is loaded or assigned.
        /// </summary>
        public StartPointEndPointLineComponent()
            : base()
        {
        }

        /// <summary>
        /// The arguments replace the preallocated points without copying them and without raising
        /// PropertyChanged; both must be non-null before script generation, which dereferences them
        /// unconditionally.
        /// </summary>
        public StartPointEndPointLineComponent(TwoDimensionalPoint NewStartPoint, TwoDimensionalPoint NewEndPoint)
            : this()
        {
            this.oStartPoint = NewStartPoint;

            this.oEndPoint = NewEndPoint;
        }

        /// <summary>
        /// Assigning a new point raises PropertyChanged, and a later LoadFromEDML fills that newly
        /// assigned object in place.
        /// </summary>
        public TwoDimensionalPoint StartPoint
        {
            get { return this.oStartPoint; }
            set
            {
                this.oStartPoint = value;
                this.OnPropertyChanged("StartPoint");
            }
        }

        public TwoDimensionalPoint EndPoint
        {
            get { return this.oEndPoint; }
            set
            {
                this.oEndPoint = value;
                this.OnPropertyChanged("EndPoint");                
            }
        }

        /// <summary>
        /// GenerateEDML writes this value as the LineComponentType attribute, and GetFromEDML reads
        /// it back to pick this class.
        /// </summary>
        public override LineComponentTypes LineComponentType
        {
            get
            {
                return LineComponentTypes.StartPointEndPoint;
            }
        }

        /// <summary>
        /// Starts from a default instance and then calls the shallow Copy, so the clone shares the
        /// source's point and value objects.
        /// </summary>
        public override object Clone()
        {
            StartPointEndPointLineComponent NewObject = new StartPointEndPointLineComponent();
            NewObject.Copy(this);
            return (object)NewObject;
        }


        /// <summary>
        /// The new instance has a null Color, so if the source has no Color the deep clone also
        /// ends up without one.
        /// </summary>
        public override object DeepClone()
        {
            StartPointEndPointLineComponent NewObject = new StartPointEndPointLineComponent();
            NewObject.DeepCopy(this);

            return (object)NewObject;
        }

        /// <summary>
        /// Each field becomes the same object as the source's; the cast throws InvalidCastException
        /// when the source is a different line kind.
        /// </summary>
        public override void Copy(object SourceObject)
        {
            base.Copy(SourceObject);

            StartPointEndPointLineComponent SourceLine = (StartPointEndPointLineComponent)SourceObject;

            this.oStartPoint = SourceLine.oStartPoint;
            this.oEndPoint = SourceLine.oEndPoint;
            this.oLength = SourceLine.oLength;
            this.oColor = SourceLine.oColor;
        }

        /// <summary>
        /// Calls the shallow base copy, so base data is shared with the source rather than cloned;
        /// a null source Color leaves this component's Color as it was.
        /// </summary>
        public override void DeepCopy(object SourceObject)
        {
            base.Copy(SourceObject);

            StartPointEndPointLineComponent SourceLine = (StartPointEndPointLineComponent)SourceObject;

            // Both points are cloned without a null check, so the source must have them set.
            this.oStartPoint = (TwoDimensionalPoint)SourceLine.oStartPoint.DeepClone();
            this.oEndPoint = (TwoDimensionalPoint)SourceLine.oEndPoint.DeepClone();

            // Unlike Color, Length is carried over even when it is null, so a source without a
            // length turns this component into a plain two-point line for script generation.
            if (SourceLine.oLength == null)
            {
                this.oLength = null;
            }
            else
            {
                this.oLength = (AValue)SourceLine.oLength.DeepClone();
            }

            if (SourceLine.oColor != null)
            {
                this.oColor = (AValue)SourceLine.oColor.DeepClone();
            }
        }
        
        /// <summary>
        /// Expects the inner element, not the LineComponent wrapper; a wrapper passed here fails
        /// the name check below, so only the base data would load.
        /// </summary>
        public override void LoadFromEDML(XmlElement SourceNode)
        {
            // load component elements
            if (SourceNode.ParentNode != null && SourceNode.ParentNode.NodeType == XmlNodeType.Element)
            {
                // ALineComponent.LoadFromEDML passes its own argument's parent on to AComponent,
                // so the component data comes from two levels up: inner element, then
                // LineComponent, then the component node.
                base.LoadFromEDML((XmlElement)SourceNode.ParentNode);
            }

            // With any other element name the points, Length and Color keep their current values.
            if (SourceNode.Name == StartPointEndPointLineComponent.EDMLRootNodeName)
            {
                // The loop variable is typed XmlElement, so any non-element child, such as a
                // comment, throws InvalidCastException during the loop.
                foreach (XmlElement EDMLChildElement in SourceNode.ChildNodes)
                {
                    switch (EDMLChildElement.Name)
                    {
                        case "StartPoint":
                            // Points are loaded into the existing objects, so a point that is
                            // shared after a shallow Copy changes in both components.
                            this.oStartPoint.LoadFromEDML((XmlElement)EDMLChildElement.FirstChild);
                            break;
                        case "EndPoint":
                            this.oEndPoint.LoadFromEDML((XmlElement)EDMLChildElement.FirstChild);
                            break;
                        // A Length child replaces the current value, and having one switches
                        // GenerateExpression to its length form; when the child is missing, a
                        // length set earlier stays in place.
                        case "Length":
                            this.Length = AValue.GetFromEDML((XmlElement)EDMLChildElement.FirstChild);
                            break;
                        case "Color":
                            this.Color = AValue.GetFromEDML((XmlElement)EDMLChildElement.FirstChild);
                            break;
                        default:
                            break;
                    }
                }
            }
        }

        public override XmlElement GenerateEDML(XmlDocument ParentDocument, XmlNode ParentNode)
        {
            XmlElement ThisNode = base.GenerateEDML(ParentDocument, ParentNode);

            XmlElement RootElement = ParentDocument.CreateElement(
                StartPointEndPointLineComponent.EDMLRootNodeName);

            CoreRoutines.GetDeepestChild(ThisNode).AppendChild((XmlNode)RootElement);

            // Each value is written as a named wrapper that holds the value's own element, which
            // is the shape LoadFromEDML reads through FirstChild; a null value writes nothing, so
            // loading it back keeps the default.
            if (this.StartPoint != null)
            {
                RootElement.AppendChild((XmlNode)ParentDocument.CreateElement("StartPoint"));
                RootElement.LastChild.AppendChild(
                    (XmlNode)StartPoint.GenerateEDML(ParentDocument, RootElement.LastChild));
            }

            if (this.EndPoint != null)
            {
                RootElement.AppendChild((XmlNode)ParentDocument.CreateElement("EndPoint"));
                RootElement.LastChild.AppendChild(
                    (XmlNode)EndPoint.GenerateEDML(ParentDocument, RootElement.LastChild));
            }

            if (this.Length != null)
            {
                RootElement.AppendChild((XmlNode)ParentDocument.CreateElement("Length"));
                RootElement.LastChild.AppendChild(
                    (XmlNode)Length.GenerateEDML(ParentDocument, RootElement.LastChild));
            }

            if (this.Color != null)
            {
                RootElement.AppendChild((XmlNode)ParentDocument.CreateElement("Color"));
                RootElement.LastChild.AppendChild(
                    (XmlNode)this.Color.GenerateEDML(ParentDocument, RootElement.LastChild));
            }

            return ThisNode;
        }

        /// <summary>
        /// Base statements come first, then the start point, end point and the optional values;
        /// GeneratePostStatements keeps the same order, and both points must be non-null.
        /// </summary>
        public override CodeStatementCollection GeneratePreStatements()
        {
            CodeStatementCollection RetValue =  base.GeneratePreStatements();

            RetValue.AddRange(this.StartPoint.GeneratePreStatements());
            RetValue.AddRange(this.EndPoint.GeneratePreStatements());

            if (this.Length != null)
            {
                RetValue.AddRange(this.Length.GeneratePreStatements());
            }

            if (this.Color != null)
            {
                RetValue.AddRange(this.Color.GeneratePreStatements());
            }

            return RetValue;
        }

        public override CodeStatementCollection GeneratePostStatements()
        {
            CodeStatementCollection RetValue = base.GeneratePostStatements();

            RetValue.AddRange(this.StartPoint.GeneratePostStatements());
            RetValue.AddRange(this.EndPoint.GeneratePostStatements());

            if (this.Length != null)
            {
                RetValue.AddRange(this.Length.GeneratePostStatements());
            }

            if (this.Color != null)
            {
                RetValue.AddRange(this.Color.GeneratePostStatements());
            }

            return RetValue;
        }

        /// <summary>
        /// The created type is named "LineComponent". Without a Length its arguments are start
        /// point, end point and then Color if set; with a Length they are anchor point, length,
        /// direction and then Color if set.
        /// </summary>
        public override CodeExpressionCollection GenerateExpression()
        {
            CodeExpressionCollection RetValue = base.GenerateExpression();

            CodeObjectCreateExpression NewEDMLLine = new CodeObjectCreateExpression(
                    ALineComponent.EDMLRootNodeName);
            // With a length the line is written as anchor point, length and a fixed numeric
            // direction computed now from the current drawing points, so later changes to the
            // point values do not change the direction.
            if(this.Length != null)
            {
                // Any AnchorOption other than EndPoint anchors the line at the start point. For
                // start (0,0) and end (3,4), the start anchor builds the vector from (0,0) to
                // (3,4), and the end anchor builds it from (3,4) to (0,0).
                if (AnchorOption == AnchorOptions.EndPoint)
                {
                    PointD sp = new PointD(this.StartPoint.GenerateDrawingPoint());
                    PointD se = new PointD(this.EndPoint.GenerateDrawingPoint());
                    VectorComponent vc= new VectorComponent();
                    // The vector runs from end to start, so the direction points back along the
                    // line from the end point anchor.
                    vc.GenerateFromStartPointEndPoint(se, sp);

                    NewEDMLLine.Parameters.Add((CodeExpression)this.EndPoint.GeneratePointCreationExpression());
                    NewEDMLLine.Parameters.Add(this.Length.GenerateExpression());
                    // The direction is written into the script as a literal number, not as an
                    // expression.
                    NewEDMLLine.Parameters.Add(new CodePrimitiveExpression(vc.Direction));
                }
                else
                {
                    PointD sp = new PointD(this.StartPoint.GenerateDrawingPoint());
                    PointD se = new PointD(this.EndPoint.GenerateDrawingPoint());
                    VectorComponent vc = new VectorComponent();
                    vc.GenerateFromStartPointEndPoint(sp, se);
                    NewEDMLLine.Parameters.Add((CodeExpression)this.StartPoint.GeneratePointCreationExpression());
                    NewEDMLLine.Parameters.Add(this.Length.GenerateExpression());
                    NewEDMLLine.Parameters.Add(new CodePrimitiveExpression(vc.Direction));
                }
            }
            else
            {
                NewEDMLLine.Parameters.Add((CodeExpression)this.StartPoint.GeneratePointCreationExpression());
                NewEDMLLine.Parameters.Add((CodeExpression)this.EndPoint.GeneratePointCreationExpression());
            }
            if (this.Color != null)
            {
                NewEDMLLine.Parameters.Add(this.Color.GenerateExpression());
            }

            RetValue.Add((CodeExpression)NewEDMLLine);

            return RetValue;
        }

        /// <summary>
        /// The shorter AddLineSE call is used only for a plain two-point line whose four
        /// coordinates are all set and whose script parameters permit reduction; every other case
        /// falls back to the general statements.
        /// </summary>
        public override CodeStatementCollection GenerateAddComponentStatements(ScriptGenerationParameters ScriptGenerationParameters)
        {
            // AddLineSE takes only coordinates, so a line with a length always goes through the
            // general statements.
            if (this.Length != null)
            {
                return base.GenerateAddComponentStatements(ScriptGenerationParameters);
            }

            // Each of the four coordinates is later asked for a double expression, so a missing
            // one falls back to the general path rather than failing.
            if (this.StartPoint.X == null || this.StartPoint.Y == null || this.EndPoint.X == null || this.EndPoint.Y == null)
            {
                return base.GenerateAddComponentStatements(ScriptGenerationParameters);
            }

            // A null parameters object is treated as not allowing reduction.
            if (ScriptGenerationParameters == null || !ScriptGenerationParameters.ValidVersionForEDMLScriptReduction)
            {
                return base.GenerateAddComponentStatements(ScriptGenerationParameters);
            }

            CodeStatementCollection RetValue = new CodeStatementCollection();

            CodeExpression[] Expressions = null;

            // Color is added as an integer sixth argument only when set, so AddLineSE is called
            // with either five or six arguments.
            if (this.Color == null)
            {
                Expressions = new CodeExpression[]
                {
                    new CodePrimitiveExpression(this.ID),
                    this.StartPoint.X.GenerateExpressionAsDouble(),
                    this.StartPoint.Y.GenerateExpressionAsDouble(),
                    this.EndPoint.X.GenerateExpressionAsDouble(),
                    this.EndPoint.Y.GenerateExpressionAsDouble()
                };
            }
            else
            {
                Expressions = new CodeExpression[]
                {
                    new CodePrimitiveExpression(this.ID),
                    this.StartPoint.X.GenerateExpressionAsDouble(),
                    this.StartPoint.Y.GenerateExpressionAsDouble(),
                    this.EndPoint.X.GenerateExpressionAsDouble(),
                    this.EndPoint.Y.GenerateExpressionAsDouble(),
                    this.Color.GenerateExpressionAsInteger()
                };
            }

            // The call is made on the generated script's own object, with the ID as a literal
            // first argument; for example, ID 7 gives AddLineSE(7, x1, y1, x2, y2), followed by a
            // colour argument when Color is set.
            RetValue.Add(new CodeMethodInvokeExpression(
                new CodeMethodReferenceExpression(new CodeThisReferenceExpression(), "AddLineSE"), 
                Expressions));

            return RetValue;
        }

        /// <summary>
        /// Color holds an integer ARGB value as text; a value that does not parse throws, and a
        /// line with no color is drawn red with a one-pixel pen.
        /// </summary>
        public override void DrawGDIPrime(Graphics SourceGraphics)
        {
            // The base draws first, so the line is painted over anything the base renders.
            base.DrawGDIPrime(SourceGraphics);

            // For example, the text "-65536" parses to 0xFFFF0000, which is opaque red; the text
            // is parsed with the current culture's number rules.
            System.Drawing.Color TheColor = (this.Color != null ? System.Drawing.Color.FromArgb(Int32.Parse(this.Color.GetValue())) : System.Drawing.Color.Red);

            // The pen is disposed after each draw, so every call creates a new one.
            using (Pen LinePen = new Pen(TheColor, 1.0F))
            {
                // Both points are converted to drawing points again on each draw, so changes to
                // the point values show up the next time the line is drawn.
                SourceGraphics.DrawLine(
                    LinePen,
                    this.StartPoint.GenerateDrawingPoint(),
                    this.EndPoint.GenerateDrawingPoint());
            }
        }

        /// <summary>
        /// Only the points and Color are checked, and only when the base is valid; Length is not
        /// part of this check, and when several values fail, the message left is the one from the
        /// last failing value.
        /// </summary>
        public override bool IsElementValid(ref string ValidationErrorMessage)
        {
            bool RetValue = true;

            if (base.IsElementValid(ref ValidationErrorMessage))
            {
                if (this.StartPoint != null && !this.StartPoint.IsElementValid(ref ValidationErrorMessage))
                {
                    RetValue = false;
                }
                if (this.EndPoint != null && !this.EndPoint.IsElementValid(ref ValidationErrorMessage))
                {
                    RetValue = false;
                }
                if (this.Color != null && !this.Color.IsElementValid(ref ValidationErrorMessage))
                {
                    RetValue = false;
                }
            }
            else
            {
                RetValue = false;
            }

            return RetValue;
        }
    }
}
