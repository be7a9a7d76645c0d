using System;
using System.Collections;
using System.Drawing;
using System.Text;

namespace ZALDETIA.Controls.RenderControl.Primes
{
    /// <summary>
    /// A closed outline made of lines and arcs, filled as FillPrime says, in the Fill color. A region arc starts at
    /// StartAngle and sweeps EndAngle degrees clockwise on screen (y down), as a Graphics arc.
    /// </summary>
    [Serializable]
    public class DrawRegion : ADrawItems
    {
        public enum RegionType
        {
            Line,
            Arc,
            Image,
            Text
        }

        /// <summary>An item's shape; rect is the rectangle it covers, kept as it is added.</summary>
        [Serializable]
        public class RegionShape
        {
            public RectangleF rect;

            internal RegionShape Copy()
            {
                return (RegionShape)MemberwiseClone();
            }
        }

        [Serializable]
        public class RegionItem
        {
            public RegionType Type;
            public object Item;

            public RegionItem(RegionType Type, object Item)
            {
                this.Type = Type;
                this.Item = Item;
            }

            /// <summary>Item and Type under the names the PK library's WindowDrawing reads.</summary>
            public object oItem { get { return Item; } set { Item = value; } }

            public RegionType eType { get { return Type; } set { Type = value; } }
        }

        [Serializable]
        public class RegionLine : RegionShape
        {
            public float X1;
            public float Y1;
            public float X2;
            public float Y2;
        }

        [Serializable]
        public class RegionArc : RegionShape
        {
            public float CenterX;
            public float CenterY;
            public float Radius;
            public float StartAngle;
            public float EndAngle;

            /// <summary>The arc as a drawing's arc: counter-clockwise with y up.</summary>
            internal DrawArc ToDrawArc()
            {
                return new DrawArc(CenterX, CenterY, Radius, 360 - StartAngle - EndAngle, 360 - StartAngle, 0, Color.Empty);
            }
        }

        /// <summary>The image the region is tiled with, by the size of a tile.</summary>
        [Serializable]
        public class RegionImage : RegionShape
        {
            public float TileWidth;
            public float TileHeight;
        }

        /// <summary>A text in the region, by its size.</summary>
        [Serializable]
        public class RegionText : RegionShape
        {
            public float Size;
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
            line.rect = new DrawLine(X1, Y1, X2, Y2, 0, Color.Empty).GetThisPrimeBounds();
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
            arc.rect = arc.ToDrawArc().GetThisPrimeBounds();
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
                    r = ((RegionArc)item.Item).ToDrawArc().GetThisPrimeBounds();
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

        public override PrimeTypes PrimeType { get { return PrimeTypes.Region; } }

        /// <summary>A copy with copies of its items, so that changing them leaves this region as it is.</summary>
        public override object Clone()
        {
            DrawRegion clone = (DrawRegion)base.Clone();
            clone.RegionItems = new ArrayList();
            foreach (RegionItem item in RegionItems)
                clone.RegionItems.Add(new RegionItem(item.Type, ((RegionShape)item.Item).Copy()));
            return clone;
        }

        /// <summary>Its outline: each line a LINE, each arc an ARC.</summary>
        public override void DrawThisPrimeDXF(ref StringBuilder sb, string LayerName)
        {
            foreach (RegionItem item in RegionItems)
            {
                if (item.Type == RegionType.Line)
                {
                    RegionLine l = (RegionLine)item.Item;
                    new DrawLine(l.X1, l.Y1, l.X2, l.Y2, 0, LineColor).DrawThisPrimeDXF(ref sb, LayerName);
                }
                else if (item.Type == RegionType.Arc)
                {
                    ((RegionArc)item.Item).ToDrawArc().DrawThisPrimeDXF(ref sb, LayerName);
                }
            }
        }
    }
}
