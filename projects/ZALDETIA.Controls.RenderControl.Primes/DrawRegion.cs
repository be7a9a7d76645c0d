using System;
using System.Collections;
using System.Drawing;

namespace ZALDETIA.Controls.RenderControl.Primes
{
    /// <summary>
    /// A closed outline made of lines and arcs, filled as FillPrime says, in the Fill color. A region arc starts at
    /// StartAngle and sweeps EndAngle degrees clockwise on screen (y down), as a Graphics arc.
    /// </summary>
    public class DrawRegion : ADrawItems
    {
        public enum RegionType
        {
            Line,
            Arc
        }

        public class RegionItem
        {
            public RegionType Type;
            public object Item;

            public RegionItem(RegionType Type, object Item)
            {
                this.Type = Type;
                this.Item = Item;
            }
        }

        public class RegionLine
        {
            public float X1;
            public float Y1;
            public float X2;
            public float Y2;
        }

        public class RegionArc
        {
            public float CenterX;
            public float CenterY;
            public float Radius;
            public float StartAngle;
            public float EndAngle;
        }

        public ArrayList RegionItems = new ArrayList();
        public Color Fill;
        public int LineStyle;

        public DrawRegion()
        {
        }

        public DrawRegion(PrimeFill Fill)
        {
            FillPrime = Fill;
        }

        public void AddLine(float X1, float Y1, float X2, float Y2)
        {
            RegionLine line = new RegionLine();
            line.X1 = X1;
            line.Y1 = Y1;
            line.X2 = X2;
            line.Y2 = Y2;
            RegionItems.Add(new RegionItem(RegionType.Line, line));
        }

        public void AddArc(float CenterX, float CenterY, float Radius, float StartAngle, float EndAngle)
        {
            RegionArc arc = new RegionArc();
            arc.CenterX = CenterX;
            arc.CenterY = CenterY;
            arc.Radius = Radius;
            arc.StartAngle = StartAngle;
            arc.EndAngle = EndAngle;
            RegionItems.Add(new RegionItem(RegionType.Arc, arc));
        }

        public override RectangleF GetThisPrimeBounds()
        {
            RectangleF bounds = RectangleF.Empty;
            bool first = true;
            foreach (RegionItem item in RegionItems)
            {
                RectangleF r;
                if (item.Type == RegionType.Line)
                {
                    RegionLine l = (RegionLine)item.Item;
                    r = new DrawLine(l.X1, l.Y1, l.X2, l.Y2, 0, Color.Empty).GetThisPrimeBounds();
                }
                else
                {
                    RegionArc a = (RegionArc)item.Item;
                    r = new DrawArc(a.CenterX, a.CenterY, a.Radius, 360 - a.StartAngle - a.EndAngle, 360 - a.StartAngle, 0, Color.Empty).GetThisPrimeBounds();
                }
                bounds = first ? r : RectangleF.Union(bounds, r);
                first = false;
            }
            return bounds;
        }

        /// <summary>The region's outline color, its fill color (Fill) and style (FillPrime), and the image it is filled with.</summary>
        public Color LineColor;
        public PrimeFill FillPrime;
        public string ImagePath;

        public void SetImage(string Path)
        {
            ImagePath = Path;
        }
    }
}
