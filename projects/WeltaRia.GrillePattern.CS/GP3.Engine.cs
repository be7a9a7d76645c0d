// Written from its callers. The prairie engine members that GP3 calls and that
// GP3 does not hold, over GP3's own structures: the division area's width
// (BasePatternLibrary.GetDOWidth over the shared DrawSurroundRoutines), the ladder counts
// (PrairieBasePattern.GetLadderCount, private there) and the ladder offsets (PrairieBasePattern's GetOffsets).
// GetJoineryTypeForPattern gives the engine the pattern's joinery, as GP12 does.
using System;
using Microsoft.VisualBasic;

namespace WeltaRia.GrillePattern
{
    public partial class GP3
    {
        /// <summary>The pattern's joinery for a glass: the pattern's own GetJoineryType rules (GP3's).</summary>
        public JoineryInfo GetJoineryTypeForPattern(Glass oGlass)
        {
            return GetJoineryType(oGlass);
        }

        /// <summary>
        /// Gets the start and the width of the division area of the glass: its daylight opening or
        /// its glass, as the joinery's DivisionStartPoint says, drawn in by the light-speed offsets.
        /// Only the first comp length is used; with no segments both are 0.
        /// </summary>
        private void GetDOWidth(Glass SourceGlass, AWindow owindow, ref float DivStartX, ref float DivWidth, ref JoineryInfo JoineryI)
        {
            DrawSurroundRoutines.CompSettings compSettings = default;
            DrawSurroundRoutines.CompSegment[] lengths = null;
            SegmentList tSegList = JoineryI.DivisionStartPoint == DivisionStartPointEnum.Based_From_DaylightOpening ? SourceGlass.DOSegments : SourceGlass.GlassSegments;
            compSettings.HeadO = -JoineryI.LightSpeed_HeadOffset;
            compSettings.SillO = -JoineryI.LightSpeed_SillOffset;
            compSettings.LeftSideO = -JoineryI.LightSpeedWidthOffset;
            compSettings.RightSideO = -JoineryI.LightSpeedWidthOffset;
            if (tSegList != null)
            {
                lengths = DrawSurroundRoutines.CalcCompLengths(DrawSurroundRoutines.GetCompSegments(tSegList, SourceGlass.GlassShape, SourceGlass.GlassFacing), compSettings);
            }
            if (lengths != null && lengths.Length > 0)
            {
                DivStartX = lengths[0].OAStartX;
                DivWidth = lengths[0].OAWidth;
            }
            else
            {
                DivStartX = 0.0f;
                DivWidth = 0.0f;
            }
        }

        /// <summary>
        /// The ladders of the glass: each side named in its "Horizontal Bars" (Top, Bottom; Center
        /// on the sill) and "Vertical Bars" (Left, Right; Center on the left) answers takes the
        /// "Ladder Count" (1 where the pane has none), the others none. GP3's pattern type is always
        /// a double prairie, never the ladder whose per-side counts PrairieBasePattern reads.
        /// </summary>
        private void GetLadderCount(Glass SourceGlass, ref LadderSegs ladders)
        {
            string VertBarMode = SourceGlass.Questions["Vertical Bars"].CurrentStringValue;
            string HorzBarMode = SourceGlass.Questions["Horizontal Bars"].CurrentStringValue;
            Question count = SourceGlass.Questions["Ladder Count"];
            ladders.LadderCount = count == null ? 1 : (int)Math.Round((double)count.CurrentFloatValue);
            ladders.Head = Strings.InStr(HorzBarMode, "Top") > 0 ? ladders.LadderCount : 0;
            ladders.Sill = Strings.InStr(HorzBarMode, "Bottom") > 0 || Strings.InStr(HorzBarMode, "Center") > 0 ? ladders.LadderCount : 0;
            ladders.LeftSide = Strings.InStr(VertBarMode, "Left") > 0 || Strings.InStr(VertBarMode, "Center") > 0 ? ladders.LadderCount : 0;
            ladders.RightSide = Strings.InStr(VertBarMode, "Right") > 0 ? ladders.LadderCount : 0;
        }

        /// <summary>
        /// The offsets of each side's ladder bars from that side, null for a side without ladders:
        /// the first bar its bar daylight opening in (the "Horizontal Bar Daylight Opening" at the
        /// head and sill, the "Vertical Bar Daylight Opening" at the sides), to the bar's centre on a
        /// center-line division; each next one a "Grille Bar Spacing" and a bar further. A centered
        /// left or sill ladder is laid symmetrically about the middle of the division area. GP3's
        /// joinery sets no light-speed offsets and brings no bars through, so neither moves them;
        /// SupportBarLoc is left as passed.
        /// </summary>
        private void GetOffsets(Glass oglass, SegmentList DLOSegList, LadderSegs Ladders, DivisionStartPointEnum DivStartPoint, DivisionType divEndPoint, ref Offsets Offsets, ref double[] SupportBarLoc)
        {
            float BarThick = Grilleapp.BarThickness;
            float half = divEndPoint == DivisionType.CenterLine ? BarThick / 2 : 0;
            float SideSpacing = oglass.Questions["Vertical Bar Daylight Opening"].CurrentFloatValue;
            float HeadSillSpacing = oglass.Questions["Horizontal Bar Daylight Opening"].CurrentFloatValue;
            float BarSpacing = oglass.Questions["Grille Bar Spacing"].CurrentFloatValue;
            bool FromDO = DivStartPoint == DivisionStartPointEnum.Based_From_DaylightOpening;
            Offsets.HeadOffsets = Ladder(Ladders.Head, -HeadSillSpacing - half, BarSpacing, BarThick);
            Offsets.RightOffsets = Ladder(Ladders.RightSide, -SideSpacing - half, BarSpacing, BarThick);
            float first = -SideSpacing - half;
            if (Strings.InStr(oglass.Questions["Vertical Bars"].CurrentStringValue, "Center") > 0)
            {
                first = -(FromDO ? oglass.DOWidth : oglass.Width) / 2 + (BarSpacing / 2 + BarThick / 2) * (Ladders.LeftSide - 1);
            }
            Offsets.LeftOffsets = Ladder(Ladders.LeftSide, first, BarSpacing, BarThick);
            first = -HeadSillSpacing - half;
            if (Strings.InStr(oglass.Questions["Horizontal Bars"].CurrentStringValue, "Center") > 0)
            {
                first = -(FromDO ? oglass.DOHeight : oglass.Height) / 2 + (BarSpacing / 2 + BarThick / 2) * (Ladders.Sill - 1);
            }
            Offsets.SillOffsets = Ladder(Ladders.Sill, first, BarSpacing, BarThick);
        }

        /// <summary>count offsets from first, each a bar spacing and a bar thickness further; null for none.</summary>
        private static float[] Ladder(int count, float first, float BarSpacing, float BarThick)
        {
            if (count <= 0)
            {
                return null;
            }
            float[] offsets = new float[count];
            offsets[0] = first;
            for (int i = 1; i < count; i++)
            {
                offsets[i] = offsets[i - 1] - BarSpacing - BarThick;
            }
            return offsets;
        }
    }
}
