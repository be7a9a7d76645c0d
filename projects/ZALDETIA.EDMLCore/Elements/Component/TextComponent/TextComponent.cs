/*
 * A text component holds text, angle, size and an optional color, each as an AValue, placed at a
 * two-dimensional start point. It is built from a TextComponent XML element nested in the outer
 * Component element or from a DrawText render prime. It writes itself back in the same nesting, so
 * LoadFromEDML can read what GenerateEDML produces. For script generation it supplies its values'
 * pre and post statements, a creation expression, and either a reduced AddText call or the base
 * Components.Add form. DrawGDIPrime renders the text rotated with GDI+, and IsElementValid checks
 * each part that is set.
 */
using ZALDETIA.Controls.RenderControl;
using ZALDETIA.EDMLCore.Elements.Point;
using ZALDETIA.EDMLCore.Elements.Value;
using System;
using System.ComponentModel;
using System.Drawing;
using System.Xml;
using System.CodeDom;
using System.Windows.Forms;

namespace ZALDETIA.EDMLCore.Elements.Component.TextComponent
{
    /// <summary>
    /// Defines a text component
    /// </summary>
    public class TextComponent : AComponent
    {
        #region Constants

        new public const string EDMLRootNodeName = "TextComponent";
        #endregion

        #region Private Fields
        /// <summary>
        /// All four values start null. Every method here tolerates a null Color, while
        /// GeneratePreStatements, GeneratePostStatements, DeepCopy, the AddText form and drawing
        /// dereference text, angle and size without a check.
        /// </summary>
        private AValue m_oText;
        private AValue m_oAngle;
        private AValue m_oSize;
        private AValue m_oColor;

        #endregion

        #region Static Methods
        /// <summary>
        /// Returns null unless the node is named TextComponent. LoadFromEDML also reads the
        /// enclosing Component element's ID and link attributes through the parent node, so the
        /// node should still be attached to its Component parent. Any load error is rethrown
        /// wrapped, with the original as InnerException.
        /// </summary>
        public static AComponent GetFromEDML(XmlElement sourceNode)
        {
            AComponent newNode = null;

            if (sourceNode.Name == TextComponent.EDMLRootNodeName)
            {
                try
                {
                    newNode = new TextComponent();
                    newNode.LoadFromEDML(sourceNode);
                }
                catch (Exception ex)
                {
                    throw new Exception("Error occured while parsing XML document", ex);
                }
            }
            return newNode;
        }

        public static AComponent GetFromZALDETIAPrime(DrawText sourceText)
        {
            // Coordinates and size are stored as Single text, the angle as Integer and the text as
            // String. Each is produced by ToString in the current culture and parsed back in
            // DrawGDIPrime.
            TextComponent newTextComponent = new TextComponent(new TwoDimensionalPoint(new StaticValue(sourceText.X1.ToString(), "Single"), new StaticValue(sourceText.Y1.ToString(), "Single")), new StaticValue(sourceText.TextToDraw, "String"), new StaticValue(sourceText.Angle.ToString(), "Integer"), new StaticValue(sourceText.Size.ToString(), "Single"));

            // Color is stored as its 32-bit ARGB integer and restored with Color.FromArgb when
            // drawn. For example, opaque red, 0xFFFF0000, is written as -65536.
            newTextComponent.Color = new StaticValue(sourceText.FontColor.ToArgb().ToString(), "Integer");

            return newTextComponent;
        }
        #endregion

        #region Overriden Properties

        public override ComponentTypes Type
        {
            get
            {
                return ComponentTypes.TextComponent;
            }
        }
        #endregion

        /// <summary>
        /// The field initializer runs before either constructor, so a new component holds a point
        /// from the parameterless constructor rather than null.
        /// </summary>
        private TwoDimensionalPoint m_oStartPoint = new TwoDimensionalPoint();

        /// <summary>
        /// The values must be set or loaded before generating pre or post statements or drawing.
        /// </summary>
        public TextComponent() : base()
        {
            m_oSize = null;
            m_oAngle = null;
            m_oText = null;
            m_oColor = null;
        }

        /// <summary>
        /// Chains to the default constructor, so Color stays null and the ID gets a fresh GUID.
        /// </summary>
        public TextComponent(TwoDimensionalPoint newStartPoint, AValue newText, AValue newAngle, AValue newSize) : this()
        {
            this.m_oStartPoint = newStartPoint;
            this.m_oText = newText;
            this.m_oAngle = newAngle;
            this.m_oSize = newSize;
        }

        #region Public Properties

        /// <summary>
        /// Gets or Sets the starting Point for the text
        /// </summary>
        public TwoDimensionalPoint StartPoint
        {
            get
            {
                return this.m_oStartPoint;
            }
            set
            {
                this.m_oStartPoint = value;
                OnPropertyChanged("StartPoint");
            }
        }

        /// <summary>
        /// Gets or sets the text to be drawn
        /// </summary>
        public AValue Text
        {
            get
            {
                return this.m_oText;
            }
            set
            {
                this.m_oText = value;
                OnPropertyChanged("Text");
            }
        }

        /// <summary>
        /// Gets or sets the angle at which the text has to be drawn
        /// </summary>
        [DefaultValue("0")]
        public AValue Angle
        {
            // The DefaultValue attribute only informs designers such as a property grid; the field
            // itself still starts null.
            get
            {
                return this.m_oAngle;
            }
            set
            {
                this.m_oAngle = value;
                OnPropertyChanged("Angle");
            }
        }

        /// <summary>
        /// Gets or sets the Size of the text
        /// </summary>
        public AValue Size
        {
            get
            {
                return this.m_oSize;
            }
            set
            {
                this.m_oSize = value;
                OnPropertyChanged("Size");
            }
        }

        /// <summary>
        /// Gets or sets the Color of the text
        /// </summary>
        public AValue Color
        {
            get
            {
                return this.m_oColor;
            }
            set
            {
                this.m_oColor = value;
                OnPropertyChanged("Color");
            }
        }
        #endregion

        // Provide an implementation of the Copy method:
        #region Provide an implementation of the Copy method:

        public override void Copy(object sourceObject)
        {
            // Shallow: the point and the values are shared with the source. A later in-place
            // change, such as LoadFromEDML loading into StartPoint, affects both components.
            base.Copy(sourceObject);

            TextComponent source = (TextComponent)sourceObject;

            this.m_oStartPoint = source.m_oStartPoint;
            this.m_oText = source.m_oText;
            this.m_oAngle = source.Angle;
            this.m_oSize = source.Size;
            this.m_oColor = source.Color;

        }

        public override void DeepCopy(object sourceObject)
        {
            base.Copy(sourceObject);

            TextComponent source = (TextComponent)sourceObject;
            // Requires the source's start point, text, angle and size to be non-null. Only Color
            // is checked, and a null source Color leaves this component's current Color in place.
            this.m_oStartPoint = (TwoDimensionalPoint)source.m_oStartPoint.DeepClone();
            this.m_oText = (AValue)source.m_oText.DeepClone();
            this.m_oAngle = (AValue)source.m_oAngle.DeepClone();
            this.m_oSize = (AValue)source.m_oSize.DeepClone();

            if (source.m_oColor != null)
            {
                this.m_oColor = (AValue)source.m_oColor.DeepClone();
            }

        }

        #endregion

        // Provide an implementation of Load and Generate methods
        #region Provide an implementation of Load and Generate methods

        public override void LoadFromEDML(XmlElement sourceNode)
        {
            //Load the value of the parent node
            if (sourceNode.ParentNode != null && sourceNode.ParentNode.NodeType == XmlNodeType.Element)
            {
                // The parent is expected to be the outer Component element, whose ID and link
                // attributes the base loader reads.
                base.LoadFromEDML((XmlElement)sourceNode.ParentNode);
            }

            //Load my properties
            if (sourceNode.Name == EDMLRootNodeName)
            {
                // Comments or text nodes directly under this element match no case and are
                // ignored. Unknown element names are ignored.
                foreach (XmlNode childelement in sourceNode.ChildNodes)
                    switch (childelement.Name)
                    {
                        // Each wrapper element holds its content as its first child, which must be
                        // an element. The start point is loaded into the existing point object,
                        // which a shallow copy may share, while the values are replaced by new
                        // objects from AValue.GetFromEDML. A missing wrapper leaves the current
                        // field untouched, and fields are set directly, so no change notifications
                        // are raised.
                        case "StartPoint":
                            this.m_oStartPoint.LoadFromEDML((XmlElement)childelement.FirstChild);
                            break;
                        case "Text":
                            this.m_oText = AValue.GetFromEDML((XmlElement)childelement.FirstChild);
                            break;
                        case "Angle":
                            this.m_oAngle = AValue.GetFromEDML((XmlElement)childelement.FirstChild);
                            break;
                        case "Size":
                            this.m_oSize = AValue.GetFromEDML((XmlElement)childelement.FirstChild);
                            break;
                        case "Color":
                            this.m_oColor = AValue.GetFromEDML((XmlElement)childelement.FirstChild);
                            break;
                    }

            }
        }

        public override XmlElement GenerateEDML(XmlDocument parentDocument, XmlNode parentNode)
        {
            // The base returns an unattached Component element. The TextComponent element is
            // appended to its deepest child, giving Component > TextComponent, and the outer
            // element is what the caller receives and attaches.
            XmlElement parentXMLNode = base.GenerateEDML(parentDocument, parentNode);

            XmlElement Node = parentDocument.CreateElement(EDMLRootNodeName);

            CoreRoutines.GetDeepestChild(parentXMLNode).AppendChild(Node);

            if (this.StartPoint != null)
            {
                // Each set part becomes a named wrapper with the value's own element inside, the
                // layout LoadFromEDML reads. LastChild is the wrapper just appended, and null
                // parts are left out.
                Node.AppendChild(parentDocument.CreateElement("StartPoint"));
                Node.LastChild.AppendChild(StartPoint.GenerateEDML(parentDocument, Node.LastChild));
            }

            if (this.m_oText != null)
            {
                Node.AppendChild(parentDocument.CreateElement("Text"));
                Node.LastChild.AppendChild(Text.GenerateEDML(parentDocument, Node.LastChild));
            }

            if (this.m_oAngle != null)
            {
                Node.AppendChild(parentDocument.CreateElement("Angle"));
                Node.LastChild.AppendChild(Angle.GenerateEDML(parentDocument, Node.LastChild));
            }

            if (this.m_oSize != null)
            {
                Node.AppendChild(parentDocument.CreateElement("Size"));
                Node.LastChild.AppendChild(Size.GenerateEDML(parentDocument, Node.LastChild));
            }

            if (this.m_oColor != null)
            {
                Node.AppendChild(parentDocument.CreateElement("Color"));
                Node.LastChild.AppendChild(Color.GenerateEDML(parentDocument, Node.LastChild));
            }

            return parentXMLNode;
        }

        public override CodeStatementCollection GeneratePreStatements()
        {
            CodeStatementCollection statement_Collection = base.GeneratePreStatements();

            // Statements follow the order start point, text, angle, size, color; the first four
            // are dereferenced without a null check.
            statement_Collection.AddRange(this.StartPoint.GeneratePreStatements());
            statement_Collection.AddRange(this.Text.GeneratePreStatements());
            statement_Collection.AddRange(this.Angle.GeneratePreStatements());
            statement_Collection.AddRange(this.Size.GeneratePreStatements());

            if (this.Color != null)
            {
                statement_Collection.AddRange(this.Color.GeneratePreStatements());
            }

            return statement_Collection;
        }

        public override CodeStatementCollection GeneratePostStatements()
        {
            CodeStatementCollection statement_Collection = base.GeneratePostStatements();

            // Uses the same order and the same null rules as GeneratePreStatements.
            statement_Collection.AddRange(this.StartPoint.GeneratePostStatements());
            statement_Collection.AddRange(this.Text.GeneratePostStatements());
            statement_Collection.AddRange(this.Angle.GeneratePostStatements());
            statement_Collection.AddRange(this.Size.GeneratePostStatements());

            if (this.Color != null)
            {
                statement_Collection.AddRange(this.Color.GeneratePostStatements());
            }

            return statement_Collection;
        }

        public override CodeExpressionCollection GenerateExpression()
        {
            CodeExpressionCollection expressionCollection = base.GenerateExpression();

            CodeObjectCreateExpression oceExpression;
            // Builds new TextComponent(...) with the start point's creation expression first. Each
            // null value is left out rather than passed as null, so if only Text is null the angle
            // becomes the second argument. The result is appended to whatever the base
            // GenerateExpression returned.
            oceExpression = new CodeObjectCreateExpression(EDMLRootNodeName, new CodeExpression[] { });
            oceExpression.Parameters.Add(this.StartPoint.GeneratePointCreationExpression());

            if (this.Text != null)
            {
                oceExpression.Parameters.Add(this.Text.GenerateExpression());
            }
            if (this.Angle != null)
            {
                oceExpression.Parameters.Add(this.Angle.GenerateExpression());
            }

            if (this.Size != null)
            {
                oceExpression.Parameters.Add(this.Size.GenerateExpression());
            }

            if (this.Color != null)
            {
                oceExpression.Parameters.Add(this.Color.GenerateExpression());
            }

            expressionCollection.Add(oceExpression);

            return expressionCollection;
        }

        public override CodeStatementCollection GenerateAddComponentStatements(WeltaRia.ScriptGenerationParameters ScriptGenerationParameters)
        {
            // The reduced AddText form is used only when parameters are given and
            // ValidVersionForEDMLScriptReductionV2 is true; otherwise the base Components.Add form
            // is produced.
            if (ScriptGenerationParameters == null || ScriptGenerationParameters.ValidVersionForEDMLScriptReductionV2 == false)
                return base.GenerateAddComponentStatements(ScriptGenerationParameters);

            CodeStatementCollection statement_Collection = new CodeStatementCollection();
            CodeExpression[] args = null;
            // Emits one call, this.AddText(id, x, y, text, angle, size), with a color integer
            // appended when Color is set. Each value is converted to the type the call takes. No
            // separate ID assignment follows, because the ID is the first argument. StartPoint,
            // Text, Angle and Size must be non-null here.
            if (this.Color == null)
                args = new CodeExpression[] { new CodePrimitiveExpression(this.ID),
                    StartPoint.X.GenerateExpressionAsDouble(),
                    StartPoint.Y.GenerateExpressionAsDouble(),
                    Text.GenerateExpressionAsString(),
                    Angle.GenerateExpressionAsDouble(),
                    Size.GenerateExpressionAsDouble()
                };

            else
                args = new CodeExpression[] { new CodePrimitiveExpression(this.ID),
                    StartPoint.X.GenerateExpressionAsDouble(),
                    StartPoint.Y.GenerateExpressionAsDouble(),
                    Text.GenerateExpressionAsString(),
                    Angle.GenerateExpressionAsDouble(),
                    Size.GenerateExpressionAsDouble(),
                    Color.GenerateExpressionAsInteger()
                };

            CodeMethodInvokeExpression methodInvokeExpr = new CodeMethodInvokeExpression(new CodeMethodReferenceExpression(new CodeThisReferenceExpression(), "AddText"), args);
            statement_Collection.Add(methodInvokeExpr);

            return statement_Collection;
        }

        #endregion

        #region DrawGDI
        public override void DrawGDIPrime(Graphics sourceGraphics)
        {
            base.DrawGDIPrime(sourceGraphics);
            ZALDETIA.Controls.RenderControl.Primes.PrimeHelper ph = new Controls.RenderControl.Primes.PrimeHelper();
            // Size and angle are parsed with float.Parse in the current culture, matching how
            // GetFromZALDETIAPrime wrote them with ToString. A non-numeric value throws.
            Font font = ph.GetFont("Courier", float.Parse(this.Size.GetValue()), FontStyle.Regular);
            // The rotation is applied to the caller's Graphics and is undone after the text is
            // drawn. The value is in degrees, and the start
            // point is in rotated coordinates.
            System.Drawing.Drawing2D.GraphicsState graphicsState = sourceGraphics.Save();
            sourceGraphics.RotateTransform(float.Parse(this.Angle.GetValue()));
            // Without a Color the text is drawn in red.
            System.Drawing.Color textColor = this.Color != null ? System.Drawing.Color.FromArgb(Int32.Parse(this.Color.GetValue())) : System.Drawing.Color.Red;
            using (SolidBrush textBrush = new SolidBrush(textColor))
            {
                sourceGraphics.DrawString(this.Text.GetValue(), font, textBrush, this.StartPoint.GenerateDrawingPoint());
            }
            sourceGraphics.Restore(graphicsState);
        }
        #endregion

        /// <summary>
        /// Returns false at once when the base check fails, without checking the parts. Otherwise
        /// every non-null part is checked even after one fails, each with the same
        /// validationErrorMessage reference, and a null part counts as valid.
        /// </summary>
        public override bool IsElementValid(ref string validationErrorMessage)
        {
            bool returnValue = true;

            if (base.IsElementValid(ref validationErrorMessage))
            {
                if (this.StartPoint != null && !this.StartPoint.IsElementValid(ref validationErrorMessage))
                {
                    returnValue = false;
                }
                if (this.Text != null && !this.Text.IsElementValid(ref validationErrorMessage))
                {
                    returnValue = false;
                }
                if (this.Angle != null && !this.Angle.IsElementValid(ref validationErrorMessage))
                {
                    returnValue = false;
                }

                if (this.Size != null && !this.Size.IsElementValid(ref validationErrorMessage))
                {
                    returnValue = false;
                }

                if (this.Color != null && !this.Color.IsElementValid(ref validationErrorMessage))
                {
                    returnValue = false;
                }

            }
            else
            {
                returnValue = false;
            }

            return returnValue;
        }

    }
}
