// Written from its callers. The prairie engine members that GP2's pieces call in
// the forms PrairieBasePattern holds them (private there, over its JoineryInfoPrairie): the
// same rules over GP2's own structures (JoineryInfo, LadderSegs, DivisionType).
using System;
using System.Collections.Generic;
using Microsoft.VisualBasic;

namespace WeltaRia.GrillePattern
{
    public partial class GP2
    {
        /// <summary>
        /// The most openings of at least MinLength that fit DOLength with a bar between each two:
        /// (DOLength + bar) / (MinLength + bar), rounded to the nearest, one less where that rounding
        /// leaves openings under MinLength.
        /// </summary>
        private int GetMaxNum(float DOLength, float MinLength)
        {
            float barWidth = Grilleapp.BarThickness;
            int maxNum = (int)Math.Round((DOLength + barWidth) / (MinLength + barWidth));
            if ((DOLength - barWidth * (maxNum - 1)) / maxNum < MinLength)
            {
                maxNum = maxNum - 1;
            }
            return maxNum;
        }

        /// <summary>The joinery's support bars; where they are optional, the glass's "Support Bars" answer chooses stub or full supports.</summary>
        private SupportBarsValid GetsupportBarType(Glass oGlass, ref JoineryInfo joinery)
        {
            SupportBarsValid result = joinery.SupportBarsValid;
            if (oGlass != null)
            {
                Question support = oGlass.Questions["Support Bars"];
                if (support != null && joinery.SupportBarsValid == SupportBarsValid.OptionalSupports)
                {
                    switch (support.CurrentAnswer.BackendName)
                    {
                        case "Stub Supports":
                            result = SupportBarsValid.StubSupports;
                            break;
                        case "Full Supports":
                            result = SupportBarsValid.FullSupports;
                            break;
                    }
                }
            }
            return result;
        }

        /// <summary>
        /// Whether a bar cannot be drawn: it has no segments, or (but in a parallelogram) it is a
        /// curved horizontal bar with an arc ending past 181 degrees either way.
        /// </summary>
        private static bool CheckBarProblems(Glass oGlass, GrilleBar bar)
        {
            bool result = false;
            if (bar.GrilleBarSegments.Count == 0)
            {
                return true;
            }
            if (oGlass.GlassShape != WindowTypes.ParallelogramType && bar.GrilleBarType == GrilleBarTypes.CurvedHorizontalBar)
            {
                foreach (ISegment segment in bar.GrilleBarSegments)
                {
                    if (segment.SegmentType == SegmentTypes.ArcSegmentType)
                    {
                        RadiusSegment arc = (RadiusSegment)segment;
                        if (Math.Round(arc.EndAngle, 3) > Math.Round(3.159045946109736, 3) || Math.Round(arc.EndAngle, 3) < Math.Round(-3.159045946109736, 3))
                        {
                            result = true;
                        }
                    }
                }
            }
            return result;
        }

        /// <summary>
        /// The bar centres that divide TotalDist from startPoint into numDivisions parts: equal
        /// daylight openings between the bars, or equal centre-to-centre spacing (PrairieBasePattern's InsideToInside
        /// and CenterToCenter, which GP2 names DaylightOpening and CenterLine).
        /// </summary>
        private List<float> GetEqualDivisions(DivisionType division, float numDivisions, float TotalDist, float startPoint)
        {
            List<float> result = new List<float>();
            float barThickness = Grilleapp.BarThickness;
            float totalBarSpace = barThickness * (numDivisions - 1);
            float freeSpace;
            switch (division)
            {
                case DivisionType.DaylightOpening:
                    freeSpace = (TotalDist - totalBarSpace) / numDivisions;
                    result.Add(startPoint + freeSpace + barThickness / 2);
                    for (int i = 1; i <= Convert.ToInt32(numDivisions - 2); i++)
                    {
                        result.Add(result[i - 1] + freeSpace + barThickness / 2 + barThickness / 2);
                    }
                    break;
                case DivisionType.CenterLine:
                    freeSpace = TotalDist / numDivisions;
                    result.Add(startPoint + freeSpace);
                    for (int i = 1; i <= Convert.ToInt32(numDivisions - 2); i++)
                    {
                        result.Add(result[i - 1] + freeSpace);
                    }
                    break;
            }
            return result;
        }

        /// <summary>
        /// Shows the daylight opening questions (DOSizing) or the bar spacing question on the glass
        /// that starts where the last glass starts, once any glass is divided "Custom"; double
        /// prairie and ladder patterns show the bar spacing too. Every other glass hides them.
        /// </summary>
        private void SetDOSizeVisibility(bool DOSizing)
        {
            bool perimDOsOnly = false;
            foreach (Glass pane in glass)
            {
                if (Strings.InStr(pane.Questions["Grille Division Type"].CurrentStringValue, "Custom") > 0)
                {
                    perimDOsOnly = true;
                    break;
                }
            }
            Glass last = glass[glass.Count - 1];
            foreach (Glass pane in glass)
            {
                bool notBottomGlass = pane.StartX == last.StartX && pane.StartY == last.StartY;
                JoineryInfo joinery = GetPatternJoineryType(pane);
                Question spacing = pane.Questions["Grille Bar Spacing"];
                pane.Questions["Vertical Bar Daylight Opening"].Visible = false;
                pane.Questions["Horizontal Bar Daylight Opening"].Visible = false;
                if (spacing != null)
                {
                    spacing.Visible = false;
                }
                if (notBottomGlass && perimDOsOnly && pane.Questions["Grille Division Type"].CurrentStringValue != "None")
                {
                    if (DOSizing)
                    {
                        pane.Questions["Vertical Bar Daylight Opening"].Visible = true;
                        pane.Questions["Horizontal Bar Daylight Opening"].Visible = true;
                    }
                    else if (spacing != null)
                    {
                        spacing.Visible = true;
                    }
                    if ((joinery.PatternType == PatternTypes.DblPrairie || joinery.PatternType == PatternTypes.Ladder) && spacing != null)
                    {
                        spacing.Visible = true;
                    }
                }
            }
        }

        /// <summary>
        /// Whether the list already holds the new bar: a boundary bar whose ends and centre lie within
        /// 1/32, or a straight bar on the same line (both ends within 0.001) that meets it.
        /// </summary>
        private static bool ValidateDuplicateBar(GrilleBarList bars, GrilleBar newBar)
        {
            switch (newBar.GrilleBarType)
            {
                case GrilleBarTypes.eBoundary:
                    foreach (GrilleBar bar in bars)
                    {
                        if (bar.GrilleBarType == newBar.GrilleBarType && Math.Abs(bar.DrawStartX - newBar.DrawStartX) < 1f / 32 && Math.Abs(bar.DrawStartY - newBar.DrawStartY) < 1f / 32
                            && Math.Abs(bar.DrawEndX - newBar.DrawEndX) < 1f / 32 && Math.Abs(bar.DrawEndY - newBar.DrawEndY) < 1f / 32
                            && Math.Abs(bar.CenterX - newBar.CenterX) < 1f / 32 && Math.Abs(bar.CenterY - newBar.CenterY) < 1f / 32)
                        {
                            return true;
                        }
                    }
                    break;
                case GrilleBarTypes.eHorizontal:
                case GrilleBarTypes.eVertical:
                case GrilleBarTypes.eDiagonal:
                    foreach (GrilleBar bar in bars)
                    {
                        double toStart = DrawSurroundRoutines.Calculate_Perpendicular_Distance(newBar.DrawStartX, newBar.DrawStartY, newBar.DrawEndX, newBar.DrawEndY, bar.DrawStartX, bar.DrawStartY);
                        double toEnd = DrawSurroundRoutines.Calculate_Perpendicular_Distance(newBar.DrawStartX, newBar.DrawStartY, newBar.DrawEndX, newBar.DrawEndY, bar.DrawEndX, bar.DrawEndY);
                        if (toStart < 0.001f && toEnd < 0.001f)
                        {
                            // Collinear bars that do not meet are kept.
                            if (DrawSurroundRoutines.IsPointOnGrilleBar(bar, new Point(newBar.DrawStartX, newBar.DrawStartY))
                                || DrawSurroundRoutines.IsPointOnGrilleBar(bar, new Point(newBar.DrawEndX, newBar.DrawEndY))
                                || DrawSurroundRoutines.IsPointOnGrilleBar(newBar, new Point(bar.DrawStartX, bar.DrawStartY))
                                || DrawSurroundRoutines.IsPointOnGrilleBar(newBar, new Point(bar.DrawEndX, bar.DrawEndY)))
                            {
                                return true;
                            }
                        }
                    }
                    break;
            }
            return false;
        }

        /// <summary>
        /// The ladders at each side of the glass. A ladder pattern takes each named side's own count
        /// (at least 1); the others take the "Ladder Count" (1 where it can't be read) on the sides
        /// the bar answers name and 0 elsewhere. A centre bar counts as the sill's (horizontal) or
        /// the left side's (vertical).
        /// </summary>
        private void GetLadderCount(Glass SourceGlass, ref LadderSegs ladders)
        {
            JoineryInfo joinery = GetPatternJoineryType(SourceGlass);
            string vertBarMode = SourceGlass.Questions["Vertical Bars"].CurrentStringValue;
            string horzBarMode = SourceGlass.Questions["Horizontal Bars"].CurrentStringValue;
            try
            {
                ladders.LadderCount = (int)Math.Round(SourceGlass.Questions["Ladder Count"].CurrentFloatValue);
            }
            catch (Exception)
            {
                ladders.LadderCount = 1;
            }
            if (joinery.PatternType == PatternTypes.Ladder)
            {
                if (Strings.InStr(horzBarMode, "Top") > 0)
                {
                    ladders.Head = AtLeastOne(SourceGlass.Questions["Ladder Count Head"].CurrentFloatValue);
                }
                if (Strings.InStr(horzBarMode, "Bottom") > 0 || Strings.InStr(horzBarMode, "Center") > 0)
                {
                    ladders.Sill = AtLeastOne(SourceGlass.Questions["Ladder Count Sill"].CurrentFloatValue);
                }
                if (Strings.InStr(vertBarMode, "Left") > 0 || Strings.InStr(vertBarMode, "Center") > 0)
                {
                    ladders.LeftSide = AtLeastOne(SourceGlass.Questions["Ladder Count Left"].CurrentFloatValue);
                }
                if (Strings.InStr(vertBarMode, "Right") > 0)
                {
                    ladders.RightSide = AtLeastOne(SourceGlass.Questions["Ladder Count Right"].CurrentFloatValue);
                }
            }
            else
            {
                ladders.Head = Strings.InStr(horzBarMode, "Top") > 0 ? ladders.LadderCount : 0;
                ladders.Sill = Strings.InStr(horzBarMode, "Bottom") > 0 || Strings.InStr(horzBarMode, "Center") > 0 ? ladders.LadderCount : 0;
                ladders.LeftSide = Strings.InStr(vertBarMode, "Left") > 0 || Strings.InStr(vertBarMode, "Center") > 0 ? ladders.LadderCount : 0;
                ladders.RightSide = Strings.InStr(vertBarMode, "Right") > 0 ? ladders.LadderCount : 0;
            }
        }

        /// <summary>A side's ladder count: the answer, whole, and 1 where it is none or less.</summary>
        private static int AtLeastOne(float count)
        {
            int result = (int)Math.Round(count);
            return result <= 0 ? 1 : result;
        }
    }
}
