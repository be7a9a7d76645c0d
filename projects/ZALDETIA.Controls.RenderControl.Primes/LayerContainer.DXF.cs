using System;
using System.Text;

namespace ZALDETIA.Controls.RenderControl.Primes
{
    public partial class LayerContainer
    {
        /// <summary>The name the layer is shown by; whether a DXF export writes its lines and arcs as one polyline.</summary>
        public string sDisplayName = string.Empty;
        public bool bSaveAsPoly;

        /// <summary>The layer, its primitives and its settings, as a string LoadSerialization reads back.</summary>
        public string GetSerialization()
        {
            return ContainerSerialization.Get(this);
        }

        public void LoadSerialization(string Serialization)
        {
            ContainerSerialization.Load(this, Serialization);
        }

        /// <summary>
        /// The layer's lines and arcs, in their order, as one LWPOLYLINE with the handle given (each
        /// arc's vertex bulged by its sweep); its dimension lines and texts when they are exported,
        /// and its other primitives, each as its own entity.
        /// </summary>
        public void DrawDXFAsPoly(ref StringBuilder sb, string ContainerName, string Handle, bool ExportDimensionLine, bool ExportDrawText)
        {
            StringBuilder vertices = new StringBuilder();
            int count = 0;
            float endX = 0, endY = 0;
            foreach (IDrawItems prime in oPrimes)
            {
                DrawLine line = prime as DrawLine;
                DrawArc arc = prime as DrawArc;
                if (line != null || arc != null)
                {
                    ADrawItems.AppendValue(vertices, 10, line != null ? line.X1 : arc.X1);
                    ADrawItems.AppendValue(vertices, 20, line != null ? line.Y1 : arc.Y1);
                    ADrawItems.AppendValue(vertices, 42, line != null ? 0 : (float)Math.Tan(arc.SweepAngle * Math.PI / 720));
                    endX = line != null ? line.X2 : arc.X2;
                    endY = line != null ? line.Y2 : arc.Y2;
                    count++;
                }
                else if ((ExportDimensionLine || !(prime is DrawDimensionLine)) && (ExportDrawText || !(prime is DrawText)))
                {
                    prime.DrawThisPrimeDXF(ref sb, sLayerName);
                }
            }
            if (count == 0)
                return;
            ADrawItems.AppendValue(vertices, 10, endX);
            ADrawItems.AppendValue(vertices, 20, endY);
            ADrawItems.AppendEntity(sb, "LWPOLYLINE", sLayerName);
            sb.Append("  5\n" + Handle + "\n");
            ADrawItems.AppendValue(sb, 90, count + 1);
            ADrawItems.AppendValue(sb, 70, 0);
            sb.Append(vertices.ToString());
        }
    }
}
