/*
 * Writes one dimension line as an AutoCAD DXF DIMENSION entity of the aligned type. The
 * constructor copies an existing line's state through a binary serialization round trip.
 * DrawThisPrimeDXF then appends group-code/value pairs in order: the entity header, the definition
 * and text points, the display text, the angle, the two measured points, and extended data that
 * sets text height from m_fSize. The display text comes from
 * AlveVioExportCADHelper.OverrideDimensionText, which rewrites decimal lengths as sixteenth-inch
 * fractions.
 */
using System;
using System.Globalization;
using System.Text;

using ZALDETIA.Controls.RenderControl;
using ZALDETIA.Controls.RenderControl.DrawDXF.Autocad;
using ZALDETIA.Controls.RenderControl.Primes;

namespace TalsaVel
{
    public class AlveVioDrawDimensionLine : DrawDimensionLine
    {
        private string m_sDimensionTextOverride = string.Empty;
        public AlveVioDrawDimensionLine(DrawDimensionLine drawDimensionLine)
        {
            // The serialized form of the source line is loaded into this instance, so it starts
            // with the same points, text and size.
            this.LoadBinarySerialization(drawDimensionLine.GetBinarySerialization());
        }

        override public void DrawThisPrimeDXF(ref StringBuilder sb, string LayerName)
        {
            sb.Append("  0\n" + EEntityTypes.DIMENSION.ToString().ToUpper() + "\n");
            sb.Append("100\nAcDbEntity\n");
            sb.Append("  8\n" + LayerName.Replace(' ', '_') + "\n");
            sb.Append("100\nAcDbDimension\n");
            sb.Append("  2\n" + m_sBlockHandle + "\n");

            // A diagonal "Frame Radius" line is flattened to horizontal by moving the second point
            // to the first point's Y. This changes the stored field, so later calls and the
            // measured points below also see the flattened line.
            if ((m_x1 != m_x2) && (m_y1 != m_y2) && m_sDimensionText.Contains("Frame Radius"))
            {
                m_y2 = m_y1;
            }

            // Px and Py give the midpoint, where the text is placed; for x1 = 0 and x2 = 10, Px =
            // 10 - 5 = 5.
            float Px = m_x2 - ((m_x2 - m_x1) / 2);
            float Py = m_y2 - ((m_y2 - m_y1) / 2);

            const int dimensionFlag = 0;

            sb.Append(" " + (10).ToString() + "\n" + m_x2.ToString(CultureInfo.InvariantCulture) + "\n");
            sb.Append(" " + (20).ToString() + "\n" + m_y2.ToString(CultureInfo.InvariantCulture) + "\n");
            sb.Append(" " + (30).ToString() + "\n0.0\n");

            sb.Append(" " + (11).ToString() + "\n" + Px.ToString(CultureInfo.InvariantCulture) + "\n");
            sb.Append(" " + (21).ToString() + "\n" + Py.ToString(CultureInfo.InvariantCulture) + "\n");
            sb.Append(" " + (31).ToString() + "\n0.0\n");
            sb.Append(" " + (70).ToString() + "\n" + "    " + dimensionFlag.ToString() + "\n");

            // The override is computed only on the first call and then cached in the field. A
            // later change to m_sDimensionText does not update it.
            if (string.IsNullOrEmpty(m_sDimensionTextOverride))
            {
                m_sDimensionTextOverride = AlveVioExportCADHelper.OverrideDimensionText(m_sDimensionText);
            }

            // If the helper returns empty because the text is not in a format it recognises, the
            // raw text is used unchanged.
            if (string.IsNullOrEmpty(m_sDimensionTextOverride))
            {
                m_sDimensionTextOverride = m_sDimensionText;
            }

            sb.Append((1).ToString().PadLeft(3) + "\n" + m_sDimensionTextOverride + "\n");
            // Despite its name, the value is in degrees. For a line from (0,0) to (10,10),
            // Atan2(10, 10) is π/4, which gives 45.
            double angleRadiansToNormal = PrimeHelper.ConvertRadiansToDegrees(Math.Atan2(m_y2 - m_y1, m_x2 - m_x1));
            sb.Append((50).ToString() + "\n" + angleRadiansToNormal.ToString(CultureInfo.InvariantCulture) + "\n");

            sb.Append("100\nAcDbAlignedDimension\n");

            // Groups 13/23/33 and 14/24/34 are the two measured endpoints of the aligned
            // dimension.
            sb.Append((13).ToString().PadLeft(3) + "\n" + m_x1.ToString(CultureInfo.InvariantCulture) + "\n");
            sb.Append((23).ToString().PadLeft(3) + "\n" + m_y1.ToString(CultureInfo.InvariantCulture) + "\n");
            sb.Append((33).ToString().PadLeft(3) + "\n0.0\n");

            sb.Append((14).ToString().PadLeft(3) + "\n" + m_x2.ToString(CultureInfo.InvariantCulture) + "\n");
            sb.Append((24).ToString().PadLeft(3) + "\n" + m_y2.ToString(CultureInfo.InvariantCulture) + "\n");
            sb.Append((34).ToString().PadLeft(3) + "\n0.0\n");

            // The extended data is built as a brace-enclosed list of 1070 code / value pairs.
            // DIMTXT (140) takes m_fSize as the text height, and 73 and 74 are set to 0.
            sb.Append("1001\nACAD\n1000\nDimensionTextStyle\n1002\n{\n");
            sb.Append("1070\n140\n1040\n" + m_fSize.ToString(CultureInfo.InvariantCulture) + "\n");
            sb.Append("1070\n    73\n1070\n     0\n1070\n    74\n1070\n     0\n");
            sb.Append("1002\n}\n");
        }
    }
}
