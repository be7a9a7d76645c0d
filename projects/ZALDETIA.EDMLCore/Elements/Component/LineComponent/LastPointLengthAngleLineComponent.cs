/*
 * Represents a line that starts at the previous component's end point and is defined by a Length,
 * an Angle and an optional Color. The line stores these as named wrapper elements inside its own
 * element, which GenerateEDML nests under the LineComponent element and LoadFromEDML reads back
 * after delegating upward. The line can be copied shallowly, sharing value objects, or deeply,
 * cloning them. For code generation it gathers the pre and post statements of its values and emits
 * an object-creation expression whose first argument is the EndPoint of the last entry in
 * Components. Validation checks the base first and then each value that is set.
 */
using System.Xml;
using System.CodeDom;

using System.Drawing;
using ZALDETIA.Controls.RenderControl.Primes;

using WeltaRia.PKLibrary;

using ZALDETIA.EDMLCore.Elements.Value;
using ZALDETIA.EDMLCore.Elements.Point;

namespace ZALDETIA.EDMLCore.Elements.Component.LineComponent
{
    public class LastPointLengthAngleLineComponent : ALineComponent
    {
        /// <summary>
        /// LoadFromEDML reads the children only when the node it is handed has this name.
        /// </summary>
        public const string EDMLRootNodeName = "LastPointLengthAngleLineComponent";

        private AValue oAngle;

        public LastPointLengthAngleLineComponent()
            : base()
        {
        }

        /// <summary>
        /// Sets the fields directly, so no PropertyChanged is raised, and Color stays null.
        /// </summary>
        public LastPointLengthAngleLineComponent(AValue NewLength, AValue NewAngle)
            : this()
        {
            this.oLength = NewLength;
            this.oAngle = NewAngle;
        }

        public AValue Angle
        {
            get { return this.oAngle; }
            set
            {
                this.oAngle = value;
                this.OnPropertyChanged("Angle");
            }
        }

        public override LineComponentTypes LineComponentType
        {
            get
            {
                return LineComponentTypes.LastPointLengthAngle;
            }
        }

        /// <summary>
        /// Clone shares the source's value objects through Copy, while DeepClone clones them
        /// through DeepCopy.
        /// </summary>
        public override object Clone()
        {
            LastPointLengthAngleLineComponent NewObject = new LastPointLengthAngleLineComponent();
            NewObject.Copy(this);
            return (object)NewObject;
        }


        public override object DeepClone()
        {
            LastPointLengthAngleLineComponent NewObject = new LastPointLengthAngleLineComponent();
            NewObject.DeepCopy(this);

            return (object)NewObject;
        }

        /// <summary>
        /// The new line holds the same AValue references as the source, so later edits made inside
        /// a value object show up in both lines.
        /// </summary>
        public override void Copy(object SourceObject)
        {
            base.Copy(SourceObject);

            LastPointLengthAngleLineComponent SourceLine = (LastPointLengthAngleLineComponent)SourceObject;

            this.oLength = SourceLine.oLength;
            this.oAngle = SourceLine.oAngle;
            this.oColor = SourceLine.oColor;
        }

        /// <summary>
        /// The source must have both Length and Angle set, because they are cloned without a null
        /// check; when the source Color is null, this object's Color is left unchanged.
        /// </summary>
        public override void DeepCopy(object SourceObject)
        {
            base.DeepCopy(SourceObject);

            LastPointLengthAngleLineComponent SourceLine = (LastPointLengthAngleLineComponent)SourceObject;

            this.oLength = (AValue)SourceLine.oLength.DeepClone();
            this.oAngle = (AValue)SourceLine.oAngle.DeepClone();

            if (SourceLine.oColor != null)
            {
                this.oColor = (AValue)SourceLine.oColor.DeepClone();
            }
        }
        
        /// <summary>
        /// The base is loaded first from the parent LineComponent element. Each known child then
        /// wraps one value element as its first child; unknown names are skipped, and a repeated
        /// name overwrites the earlier value. Every child node must be an element for the foreach
        /// cast to succeed.
        /// </summary>
        public override void LoadFromEDML(XmlElement SourceNode)
        {
            // load component elements
            if (SourceNode.ParentNode != null && SourceNode.ParentNode.NodeType == XmlNodeType.Element)
            {
                base.LoadFromEDML((XmlElement)SourceNode.ParentNode);
            }

            if (SourceNode.Name == LastPointLengthAngleLineComponent.EDMLRootNodeName)
            {
                foreach (XmlElement EDMLChildElement in SourceNode.ChildNodes)
                {
                    switch (EDMLChildElement.Name)
                    {
                        case "Length":
                            this.Length = AValue.GetFromEDML((XmlElement)EDMLChildElement.FirstChild);
                            break;
                        case "Angle":
                            this.Angle = AValue.GetFromEDML((XmlElement)EDMLChildElement.FirstChild);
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

        /// <summary>
        /// The base returns the component node, whose deepest child is the LineComponent element,
        /// and this element is appended there. A value that is null is omitted entirely, so on
        /// loading it stays unset.
        /// </summary>
        public override XmlElement GenerateEDML(XmlDocument ParentDocument, XmlNode ParentNode)
        {
            XmlElement ThisNode = base.GenerateEDML(ParentDocument, ParentNode);

            XmlElement RootElement = ParentDocument.CreateElement(
                LastPointLengthAngleLineComponent.EDMLRootNodeName);

            CoreRoutines.GetDeepestChild(ThisNode).AppendChild((XmlNode)RootElement);

            if (this.Length != null)
            {
                // LastChild is the wrapper that was just appended, so the value's XML is placed
                // inside it.
                RootElement.AppendChild((XmlNode)ParentDocument.CreateElement("Length"));
                RootElement.LastChild.AppendChild(
                    (XmlNode)Length.GenerateEDML(ParentDocument, RootElement.LastChild));
            }

            if (this.Angle != null)
            {
                RootElement.AppendChild((XmlNode)ParentDocument.CreateElement("Angle"));
                RootElement.LastChild.AppendChild(
                    (XmlNode)Angle.GenerateEDML(ParentDocument, RootElement.LastChild));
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
        /// Unlike GenerateEDML, this requires Length and Angle to be non-null, and only Color is
        /// optional; statements come in the order base, Length, Angle, Color.
        /// </summary>
        public override CodeStatementCollection GeneratePreStatements()
        {
            CodeStatementCollection RetValue = base.GeneratePreStatements();

            RetValue.AddRange(this.Length.GeneratePreStatements());
            RetValue.AddRange(this.Angle.GeneratePreStatements());

            if (this.Color != null)
            {
                RetValue.AddRange(this.Color.GeneratePreStatements());
            }

            return RetValue;
        }

        /// <summary>
        /// The base contributes its post statements here, ahead of those of the child values.
        /// </summary>
        public override CodeStatementCollection GeneratePostStatements()
        {
            CodeStatementCollection RetValue = base.GeneratePostStatements();

            // Length and Angle must be set here as well, while Color is added only when present.
            RetValue.AddRange(this.Length.GeneratePostStatements());
            RetValue.AddRange(this.Angle.GeneratePostStatements());

            if (this.Color != null)
            {
                RetValue.AddRange(this.Color.GeneratePostStatements());
            }

            return RetValue;
        }

        /// <summary>
        /// Always emits new LineComponent(...) with one argument for the start: the index is a
        /// property reference named "Count - 1" on this.Components, so the generated text reads
        /// this.Components[this.Components.Count - 1].EndPoint, which is the last component already
        /// added.
        /// </summary>
        public override CodeExpressionCollection GenerateExpression()
        {
            CodeExpressionCollection RetValue = base.GenerateExpression();

            CodeObjectCreateExpression NewEDMLLine = new CodeObjectCreateExpression(
                    ALineComponent.EDMLRootNodeName);

            NewEDMLLine.Parameters.Add((CodeExpression)new CodePropertyReferenceExpression(
                    new CodeArrayIndexerExpression((CodeExpression)new CodePropertyReferenceExpression((CodeExpression)(new CodeThisReferenceExpression()), "Components"),
                    new CodeExpression[] 
                { 
                    new CodePropertyReferenceExpression((CodeExpression)new CodePropertyReferenceExpression((CodeExpression)(new CodeThisReferenceExpression()), "Components"), 
                    "Count - 1")
                }), "EndPoint"));
            // Values that are not set are skipped, so later arguments move left; with Length and
            // Angle set and Color null, the expression gets three arguments.
            if (this.Length != null)
            {
                NewEDMLLine.Parameters.Add(this.Length.GenerateExpression());
            }
            if (this.Angle != null)
            {
                NewEDMLLine.Parameters.Add(this.Angle.GenerateExpression());
            }
            if (this.Color != null)
            {
                NewEDMLLine.Parameters.Add(this.Color.GenerateExpression());
            }

            RetValue.Add((CodeExpression)NewEDMLLine);

            return RetValue;
        }

        /// <summary>
        /// If the base check fails, the values are not examined; otherwise every value that is set
        /// is checked without stopping early, so each failing value can write to
        /// ValidationErrorMessage, and a value that is null counts as valid.
        /// </summary>
        public override bool IsElementValid(ref string ValidationErrorMessage)
        {
            bool RetValue = true;

            if (base.IsElementValid(ref ValidationErrorMessage))
            {
                if (this.Length != null && !this.Length.IsElementValid(ref ValidationErrorMessage))
                {
                    RetValue = false;
                }
                if (this.Angle != null && !this.Angle.IsElementValid(ref ValidationErrorMessage))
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
