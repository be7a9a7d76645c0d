using System.Drawing;
using System.IO;
using System.Text;
using ZALDETIA.Controls.RenderControl.DrawDXF.Autocad;

namespace ZALDETIA.Controls.RenderControl.Primes
{
    /// <summary>
    /// The dimension line as a DXF writer sees it (TalsaVel's AlveVioDrawDimensionLine derives from it): its
    /// points, text and size under the names the writer reads, its DXF entity and a binary copy.
    /// </summary>
    public partial class DrawDimensionLine
    {
        protected float m_x1 { get { return X1; } set { X1 = value; } }
        protected float m_y1 { get { return Y1; } set { Y1 = value; } }
        protected float m_x2 { get { return X2; } set { X2 = value; } }
        protected float m_y2 { get { return Y2; } set { Y2 = value; } }
        protected string m_sDimensionText { get { return DimensionText; } set { DimensionText = value; } }
        protected float m_fSize { get { return Size; } set { Size = value; } }
        /// <summary>The name of the block that draws the dimension (DXF group 2).</summary>
        protected string m_sBlockHandle = string.Empty;

        public override PrimeTypes PrimeType { get { return PrimeTypes.Dimension_line; } }

        /// <summary>The line as an aligned DIMENSION entity on the layer: its points, its text at their midpoint.</summary>
        public override void DrawThisPrimeDXF(ref StringBuilder sb, string LayerName)
        {
            AppendEntity(sb, EEntityTypes.DIMENSION.ToString(), LayerName);
            sb.Append("  2\n" + m_sBlockHandle + "\n");
            sb.Append(" 10\n" + X2 + "\n 20\n" + Y2 + "\n 11\n" + (X1 + X2) / 2 + "\n 21\n" + (Y1 + Y2) / 2 + "\n 70\n    0\n");
            sb.Append("  1\n" + DimensionText + "\n 13\n" + X1 + "\n 23\n" + Y1 + "\n 14\n" + X2 + "\n 24\n" + Y2 + "\n");
        }

        public byte[] GetBinarySerialization()
        {
            using (var stream = new MemoryStream())
            using (var writer = new BinaryWriter(stream))
            {
                writer.Write(X1); writer.Write(Y1); writer.Write(X2); writer.Write(Y2); writer.Write(Offset);
                writer.Write(DimensionText ?? string.Empty); writer.Write(Size); writer.Write(FontColor.ToArgb());
                writer.Write(FontName ?? string.Empty); writer.Write(FontStyle); writer.Write((int)Orientation);
                writer.Write(ShowLines); writer.Write(KeepColorWhenSelected); writer.Write(m_sBlockHandle);
                writer.Flush();
                return stream.ToArray();
            }
        }

        public void LoadBinarySerialization(byte[] serialization)
        {
            using (var reader = new BinaryReader(new MemoryStream(serialization)))
            {
                X1 = reader.ReadSingle(); Y1 = reader.ReadSingle(); X2 = reader.ReadSingle(); Y2 = reader.ReadSingle(); Offset = reader.ReadSingle();
                DimensionText = reader.ReadString(); Size = reader.ReadSingle(); FontColor = Color.FromArgb(reader.ReadInt32());
                FontName = reader.ReadString(); FontStyle = reader.ReadInt32(); Orientation = (DimensionOrientation)reader.ReadInt32();
                ShowLines = reader.ReadBoolean(); KeepColorWhenSelected = reader.ReadBoolean(); m_sBlockHandle = reader.ReadString();
            }
        }
    }
}
