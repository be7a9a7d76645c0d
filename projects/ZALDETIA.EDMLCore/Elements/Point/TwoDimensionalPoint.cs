/*
 * Models a point whose X and Y are value elements, and turns it into a drawing point, generated
 * CodeDom or EDML. The EDML is a "TwoDimensionalPoint" element holding optional "X" and "Y"
 * elements, each wrapping one serialized value. GeneratePreStatements and GeneratePostStatements
 * gather each coordinate's own statements in X-then-Y order. GeneratePointCreationExpression
 * builds a PointD construction from the coordinates' double expressions.
 */
using System.Xml;
using ZALDETIA.EDMLCore.Elements.Value;
using System.Drawing;
using System.CodeDom;

namespace ZALDETIA.EDMLCore.Elements.Point
{
	public class TwoDimensionalPoint : AEDMLElement
	{
		#region Constants

		public const string EDMLRootNodeName = "TwoDimensionalPoint";

		#endregion

		#region Internal Member Declaration

		private AValue oX;
		private AValue oY;

		#endregion

		#region Public Static Functions

		public static TwoDimensionalPoint GetFromEDML(XmlElement SourceNode)
		{
			TwoDimensionalPoint EDMLElement = null;
			
			if (SourceNode.Name == EDMLRootNodeName)
			{
				EDMLElement = new TwoDimensionalPoint();
				EDMLElement.LoadFromEDML(SourceNode);
			}
			
			return EDMLElement;
		}

		#endregion

		#region Constructors

		public TwoDimensionalPoint() : base() { }

        public TwoDimensionalPoint(AValue NewX, AValue NewY) : this()
        {
            this.oX = NewX;
            this.oY = NewY;
        }

        #endregion

        #region Public Properties

        public AValue X
		{
			get { return oX; }
			set
			{
				oX = value;
						
				OnPropertyChanged ("X");
			}
		}

		public AValue Y
		{
			get { return oY; }
			set
			{
				oY = value;
						
				OnPropertyChanged ("Y");
			}
		}

        #endregion

        #region Public Member Functions

		/// <summary>
		/// Parses each coordinate's text with float.Parse under the current culture. Both values
		/// must be set and their text must parse as a number, or an exception is thrown.
		/// </summary>
		public PointF GenerateDrawingPoint()
		{
			PointF oDrawingPoint = new PointF(float.Parse(this.oX.GetValue()), float.Parse(this.oY.GetValue()));
			
			return oDrawingPoint;
		}

		public PointF GenerateVirtualDrawingPoint()
		{
			PointF oDrawingPoint = new PointF(float.Parse(this.oX.GetValue()), float.Parse(this.oY.GetValue()));
			
			return oDrawingPoint;
		}
        
        /// <summary>
        /// X and Y are dereferenced without a null check, so both must be set. X's statements come
        /// before Y's.
        /// </summary>
        public virtual CodeStatementCollection GeneratePreStatements()
        {
			CodeStatementCollection oStatements = new CodeStatementCollection();

			oStatements.AddRange(this.X.GeneratePreStatements());
			oStatements.AddRange(this.Y.GeneratePreStatements());

            return oStatements;
        }

        public virtual CodeStatementCollection GeneratePostStatements()
        {
			CodeStatementCollection oStatements = new CodeStatementCollection();

			oStatements.AddRange(this.X.GeneratePostStatements());
			oStatements.AddRange(this.Y.GeneratePostStatements());

			return oStatements;
        }

		/// <summary>
		/// A coordinate that is null, or whose expression is null, is left out. With only Y set,
		/// the result is new PointD(y) with a single argument.
		/// </summary>
		public virtual CodeObjectCreateExpression GeneratePointCreationExpression()
		{
			CodeObjectCreateExpression oNewPointCreationExpression = new CodeObjectCreateExpression("PointD");
			if (this.X != null)
			{
				CodeExpression oExp = this.X.GenerateExpressionAsDouble();
				if (oExp != null) { oNewPointCreationExpression.Parameters.Add(oExp); }
			}
			if (this.Y != null)
			{
				CodeExpression oExp = this.Y.GenerateExpressionAsDouble();
				if (oExp != null) { oNewPointCreationExpression.Parameters.Add(oExp); }
			}
			
            return oNewPointCreationExpression;
		}

        #endregion

		#region Overridden Public Properties

		public override EDMLElementTypes EDMLElementType
		{
			get { return EDMLElementTypes.Point; }	
		}
		#endregion

		#region Overridden Public Member Functions

		public override object Clone()
		{
			TwoDimensionalPoint oClone = new TwoDimensionalPoint();
			oClone.Copy(this);

			return oClone;
		}

		public override object DeepClone()
		{
			TwoDimensionalPoint oClone = new TwoDimensionalPoint();
			oClone.DeepCopy(this);

			return oClone;
		}

		/// <summary>
		/// Assigns the very same X and Y objects as the source instead of cloning them, so a change
		/// to one shared value shows in both points.
		/// </summary>
		public override void Copy(object SourceObject)
		{
			base.Copy (SourceObject);
			
			TwoDimensionalPoint oSource = (TwoDimensionalPoint)SourceObject;

			this.oX = oSource.oX;
			this.oY = oSource.oY;
		}

		/// <summary>
		/// Each source coordinate is deep-cloned without a null check, so both must be non-null.
		/// </summary>
		public override void DeepCopy(object SourceObject)
		{
			base.DeepCopy (SourceObject);
			
			TwoDimensionalPoint oSource = (TwoDimensionalPoint)SourceObject;
			
			// Clone all the child nodes
			this.oX = (AValue)oSource.oX.DeepClone();
			this.oY = (AValue)oSource.oY.DeepClone();
		}
        
		/// <summary>
		/// The parent of the point element is handed to the base loader first. The loop casts every
		/// child to XmlElement, so a comment or text child throws. Children other than X and Y are
		/// ignored, and each X or Y element must hold its value as its first child.
		/// </summary>
		public override void LoadFromEDML(XmlElement SourceNode)
		{
            if (SourceNode.ParentNode != null && SourceNode.ParentNode.NodeType == XmlNodeType.Element) { base.LoadFromEDML ((XmlElement)SourceNode.ParentNode); }

			if (SourceNode.Name == EDMLRootNodeName)
			{
				foreach (XmlElement oChildNode in SourceNode.ChildNodes)
				{
					switch (oChildNode.Name)
					{
						case "X": this.X = AValue.GetFromEDML((XmlElement)oChildNode.FirstChild); break;
                        case "Y": this.Y = AValue.GetFromEDML((XmlElement)oChildNode.FirstChild); break;
					}
				}
			}
		}

		public override XmlElement GenerateEDML(XmlDocument ParentDocument, XmlNode ParentNode)
		{
			XmlElement oRootNode = ParentDocument.CreateElement(EDMLRootNodeName);
			
			// A null coordinate produces no element, so on load that coordinate stays null in a
			// fresh point.
			if (this.X != null) 
			{ 
				oRootNode.AppendChild(ParentDocument.CreateElement("X"));
				oRootNode.LastChild.AppendChild(X.GenerateEDML(ParentDocument, oRootNode.LastChild));
			}
			if (this.Y != null) 
			{ 
				oRootNode.AppendChild(ParentDocument.CreateElement("Y"));
				oRootNode.LastChild.AppendChild(Y.GenerateEDML(ParentDocument, oRootNode.LastChild));
			}

			return oRootNode;
		}

		public override bool IsElementValid(ref string ValidationErrorMessage)
		{
			// A missing coordinate fails without adding a message. Because || short-circuits, an
			// invalid X stops the check before Y, so only X's messages are added.
			if (this.X == null || this.Y == null) { return false; }
			else if (this.X.IsElementValid(ref ValidationErrorMessage) == false || this.Y.IsElementValid(ref ValidationErrorMessage) == false) { return false; }

			return true;
		}

		#endregion
	}
}
