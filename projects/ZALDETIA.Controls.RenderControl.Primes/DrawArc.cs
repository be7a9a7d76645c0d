using System;
using System.Collections;
using System.Drawing;
using System.Text;

namespace ZALDETIA.Controls.RenderControl.Primes
{
    /// <summary>
    /// An arc of a circle, running counter-clockwise from StartAngle to EndAngle (degrees from
    /// the +x axis). (X1,Y1) is its start point and (X2,Y2) its end point, also as IDrawItems gives them.
    /// </summary>
    [Serializable]
    public partial class DrawArc : ADrawItems, IDrawItems
    {
        public float CenterX;
        public float CenterY;
        public float Radius;
        public float StartAngleRaw;
        public float EndAngleRaw;
        public float LineWidth;
        public Color LineColor;
        public int LineStyle;
        /// <summary>-1 marks a negative (cut-out) arc.</summary>
        public int Group;
        /// <summary>The bounding rectangle, set by whoever calculates it.</summary>
        public RectangleF RectF;
        /// <summary>The group of the polyline the arc belongs to, its place in the drawing order, its ID and its bill of materials.</summary>
        public int PolyGroup;
        public int DrawOrder;
        public Guid ID;
        public ArrayList MultiLevelBOM = new ArrayList();

        public DrawArc(float CenterX, float CenterY, float Radius, float StartAngle, float EndAngle, float LineWidth, Color LineColor, int LineStyle = 0)
        {
            this.CenterX = CenterX;
            this.CenterY = CenterY;
            this.Radius = Radius;
            this.StartAngleRaw = StartAngle;
            this.EndAngleRaw = EndAngle;
            this.LineWidth = LineWidth;
            this.LineColor = LineColor;
            this.LineStyle = LineStyle;
        }

        public float StartAngle
        {
            get { return (float)PrimeHelper.GetAbsoluteAngleInDegrees(StartAngleRaw); }
        }

        public float EndAngle
        {
            get { return (float)PrimeHelper.GetAbsoluteAngleInDegrees(EndAngleRaw); }
        }

        /// <summary>
        /// The angle swept from start to end, in (0, 360].
        /// </summary>
        public float SweepAngle
        {
            get
            {
                float sweep = (float)PrimeHelper.GetAbsoluteAngleInDegrees(EndAngleRaw - StartAngleRaw);
                return sweep == 0 && EndAngleRaw != StartAngleRaw ? 360 : sweep;
            }
        }

        public float X1 { get { return CenterX + Radius * (float)Math.Cos(StartAngleRaw * Math.PI / 180); } }
        public float Y1 { get { return CenterY + Radius * (float)Math.Sin(StartAngleRaw * Math.PI / 180); } }
        public float X2 { get { return CenterX + Radius * (float)Math.Cos(EndAngleRaw * Math.PI / 180); } }
        public float Y2 { get { return CenterY + Radius * (float)Math.Sin(EndAngleRaw * Math.PI / 180); } }

        public override RectangleF GetThisPrimeBounds()
        {
            return new PrimeHelper().GetArcBounds(this);
        }

        /// <summary>
        /// 0 when the other arc has the same end points in the same order, 1 when reversed, -1
        /// when they differ (within 0.0001).
        /// </summary>
        public int ComparePointsTo(DrawArc Other)
        {
            return PrimeHelper.CompareEnds(X1, Y1, X2, Y2, Other.X1, Other.Y1, Other.X2, Other.Y2);
        }

        /// <summary>The start angle and the sweep, in radians; the width of the arc's circle.</summary>
        public float StartAngleR { get { return (float)(StartAngle * Math.PI / 180); } }
        public float EndAngleR { get { return (float)(SweepAngle * Math.PI / 180); } }
        public float Width { get { return 2 * Radius; } }

        public override PrimeTypes PrimeType { get { return PrimeTypes.Arc; } }

        /// <summary>An ARC about its centre, counter-clockwise from its start to its end angle; a CIRCLE when it sweeps all round.</summary>
        public override void DrawThisPrimeDXF(ref StringBuilder sb, string LayerName)
        {
            AppendEntity(sb, SweepAngle == 360 ? "CIRCLE" : "ARC", LayerName);
            AppendValue(sb, 10, CenterX); AppendValue(sb, 20, CenterY); AppendValue(sb, 40, Radius);
            if (SweepAngle != 360)
            {
                AppendValue(sb, 50, StartAngle); AppendValue(sb, 51, EndAngle);
            }
        }

        /// <summary>An arc from one absolute angle to another, in degrees: clockwise where the end is the smaller; Reverse goes the other way round.</summary>
        public static DrawArc GenerateFromAbsoluteStartEndAngles(float CenterX, float CenterY, float Radius, float StartAngle, float EndAngle, bool Reverse, float LineWidth, Color LineColor, int LineStyle)
        {
            return Reverse != (EndAngle < StartAngle)
                ? new DrawArc(CenterX, CenterY, Radius, EndAngle, StartAngle, LineWidth, LineColor, LineStyle)
                : new DrawArc(CenterX, CenterY, Radius, StartAngle, EndAngle, LineWidth, LineColor, LineStyle);
        }
    }
}
