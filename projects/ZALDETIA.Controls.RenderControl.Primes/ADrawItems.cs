using System;
using System.Drawing;
using System.Globalization;
using System.Text;

namespace ZALDETIA.Controls.RenderControl.Primes
{
    /// <summary>
    /// The base of the drawing primitives (line, arc, text, region, rectangle) that the PK
    /// libraries hand the render control as arrays.
    /// </summary>
    [Serializable]
    public abstract class ADrawItems : IDrawItems
    {
        public abstract RectangleF GetThisPrimeBounds();

        /// <summary>True when the item keeps its own color while selected.</summary>
        public bool KeepColorWhenSelected;

        public abstract PrimeTypes PrimeType { get; }

        // The corners of the bounds, unless a primitive has points of its own (an arc's ends).
        float IDrawItems.X1 { get { return GetThisPrimeBounds().Left; } }
        float IDrawItems.Y1 { get { return GetThisPrimeBounds().Top; } }
        float IDrawItems.X2 { get { return GetThisPrimeBounds().Right; } }
        float IDrawItems.Y2 { get { return GetThisPrimeBounds().Bottom; } }

        /// <summary>The item's DXF entity on the layer (spaces in its name written as underscores); none for an item DXF has no entity for (image, grid).</summary>
        public virtual void DrawThisPrimeDXF(ref StringBuilder sb, string LayerName)
        {
        }

        /// <summary>A copy of the item.</summary>
        public virtual object Clone()
        {
            return MemberwiseClone();
        }

        /// <summary>An entity's start: its type and layer.</summary>
        protected internal static void AppendEntity(StringBuilder sb, string EntityType, string LayerName)
        {
            sb.Append("  0\n" + EntityType + "\n  8\n" + LayerName.Replace(' ', '_') + "\n");
        }

        /// <summary>A group code and its number.</summary>
        protected internal static void AppendValue(StringBuilder sb, int Code, float Value)
        {
            sb.Append(Code.ToString().PadLeft(3) + "\n" + Value.ToString(CultureInfo.InvariantCulture) + "\n");
        }
    }
}
