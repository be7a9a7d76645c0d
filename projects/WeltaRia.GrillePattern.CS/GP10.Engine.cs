// Written from its callers. The sunburst engine members that GP10's pieces call
// and that no piece of GP10 holds: the division area (BasePatternLibrary.GetDOWidth and
// GetDOHeight, over the shared DrawSurroundRoutines), the glass shape (BasePatternLibrary's GetGlassShape with
// SunburstBasePattern's override), the radius of peak, the lite and specify-question counts
// (private in SunburstBasePattern), all over GP10's own JoineryInfo; answer validation
// hands on to GrillePatternHelperFunctions. GetJoineryTypeForPattern gives the engine the
// pattern's joinery, as GP12 does.
using System;
using Microsoft.VisualBasic;

namespace WeltaRia.GrillePattern
{
    public partial class GP10
    {
        /// <summary>The pattern's joinery for a glass: the pattern's own GetJoineryType rules (GP10's).</summary>
        public JoineryInfo GetJoineryTypeForPattern(Glass oGlass)
        {
            return GetJoineryType(oGlass);
        }

        /// <summary>GP10 over another sunburst pattern's window, grille application, glass and data (GP11 shares GP10's structures).</summary>
        private static GP10 Over(AGrillePattern pattern)
        {
            return new GP10 { window = pattern.window, Grilleapp = pattern.Grilleapp, glass = pattern.glass, DataAccess = pattern.DataAccess };
        }

        /// <summary>GP10's standard spoke angles, for a pattern of GP10's structures.</summary>
        internal static void StandardSpokeAngles(AGrillePattern pattern, Glass oGlass, ref JoineryInfo TempJI)
        {
            Over(pattern).StandardSpokeAngles(oGlass, pattern.window, ref TempJI);
        }

        /// <summary>GP10's radius and spoke settings, for a pattern of GP10's structures.</summary>
        internal static void SetRadiusSpokeSettings(AGrillePattern pattern, ref JoineryInfo TempJI, Glass oGlass)
        {
            Over(pattern).SetRadiusSpokeSettings(ref TempJI, oGlass, pattern.window);
        }

        /// <summary>
        /// The overall box of the glass's division area: its daylight opening or its glass, as the
        /// joinery's DivisionStartPoint says, drawn in by the light-speed offsets. With no segments
        /// it is empty.
        /// </summary>
        private DrawSurroundRoutines.CompSegment[] GetDivisionArea(Glass SourceGlass, JoineryInfo JoineryI)
        {
            DrawSurroundRoutines.CompSettings compSettings = default;
            SegmentList tSegList;
            if (JoineryI.DivisionStartPoint == DivisionStartPointEnum.Daylight_Opening)
            {
                tSegList = SourceGlass.DOSegments;
            }
            else
            {
                tSegList = SourceGlass.GlassSegments;
            }
            // GP10 keeps one light-speed offset for the height (head and sill) and one for the width (sides).
            compSettings.HeadO = -JoineryI.LightSpeedHeightOffset;
            compSettings.SillO = -JoineryI.LightSpeedHeightOffset;
            compSettings.LeftSideO = -JoineryI.LightSpeedWidthOffset;
            compSettings.RightSideO = -JoineryI.LightSpeedWidthOffset;
            if (tSegList == null)
            {
                return null;
            }
            DrawSurroundRoutines.CompSegment[] compSegments = DrawSurroundRoutines.GetCompSegments(tSegList, SourceGlass.GlassShape, SourceGlass.GlassFacing);
            return DrawSurroundRoutines.CalcCompLengths(compSegments, compSettings);
        }

        /// <summary>Gets the start and the width of the division area of the glass.</summary>
        private void GetDOWidth(Glass SourceGlass, AWindow owindow, ref float DivStartX, ref float DivWidth, ref JoineryInfo JoineryI)
        {
            DrawSurroundRoutines.CompSegment[] lengths = GetDivisionArea(SourceGlass, JoineryI);
            // Only the first comp length is used.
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

        /// <summary>Gets the start and the height of the division area of the glass.</summary>
        private void GetDOHeight(Glass SourceGlass, AWindow owindow, ref float DivStartY, ref float DivHeight, ref JoineryInfo JoineryI)
        {
            DrawSurroundRoutines.CompSegment[] lengths = GetDivisionArea(SourceGlass, JoineryI);
            if (lengths != null && lengths.Length > 0)
            {
                DivHeight = lengths[0].OAHeight;
                DivStartY = lengths[0].OAStartY;
            }
            else
            {
                DivHeight = 0.0f;
                DivStartY = 0.0f;
            }
        }

        /// <summary>
        /// The shape and facing of the glass, the window's where the glass has none. A rectangle
        /// takes its "Rectangle Shape Type" answer; a pentagon without its lower rectangle is a
        /// bottom radius; the radius and pentagon shapes face the half of the window the glass
        /// starts in (or the window's facing), every other shape faces none.
        /// </summary>
        private void GetGlassShape(Glass SourceGlass, ref WindowTypes Shape, ref FacingTypes Facing)
        {
            if (SourceGlass != null)
            {
                if (SourceGlass.GlassShape == WindowTypes.Undefined)
                {
                    Shape = window.WindowType;
                }
                else
                {
                    Shape = SourceGlass.GlassShape;
                }
                Facing = FacingTypes.Undefined;
                if (SourceGlass.GlassFacing != FacingTypes.Undefined)
                {
                    Facing = SourceGlass.GlassFacing;
                }
                else if (window.Facing != FacingTypes.Undefined)
                {
                    Facing = window.Facing;
                }
            }
            if (Shape == WindowTypes.Rectangle)
            {
                Question oShapeType = SourceGlass.Questions["Rectangle Shape Type"];
                if (oShapeType != null && oShapeType.CurrentAnswer != null && oShapeType.CurrentAnswer.FloatValue > 0)
                {
                    Shape = (WindowTypes)(int)Math.Round((double)oShapeType.CurrentAnswer.FloatValue);
                }
            }
            if (SourceGlass.Questions["Lower Rectangle Pattern"].CurrentStringValue == "No")
            {
                switch (Shape)
                {
                    case WindowTypes.PENTAGON_A:
                    case WindowTypes.PENTAGON_B:
                    case WindowTypes.PENTAGON_C:
                    case WindowTypes.PENTAGON_D:
                    case WindowTypes.PENTAGON_HALLOW_FULLY_LITTED:
                    case WindowTypes.Pentagon:
                        Shape = WindowTypes.BOTTOM_RADIUS;
                        break;
                }
            }
            switch (Shape)
            {
                case WindowTypes.BOTTOM_LEFT_RADIUS_CORNERS:
                case WindowTypes.BOTTOM_RIGHT_RADIUS_CORNERS:
                case WindowTypes.RADIUS_BOTTOM_RIGHT:
                case WindowTypes.Radius_Corners:
                case WindowTypes.RADIUS_TOP_LEFT:
                case WindowTypes.RADIUS_BOTTOM_LEFT:
                case WindowTypes.BOTTOM_RADIUS:
                case WindowTypes.PENTAGON_A:
                case WindowTypes.PENTAGON_B:
                case WindowTypes.PENTAGON_C:
                case WindowTypes.PENTAGON_D:
                case WindowTypes.PENTAGON_HALLOW_FULLY_LITTED:
                case WindowTypes.RADIUS_LEFT:
                case WindowTypes.RADIUS_RIGHT:
                case WindowTypes.RADIUS_TOP_RIGHT:
                case WindowTypes.TOP_RADIUS:
                case WindowTypes.Rectangle:
                case WindowTypes.Pentagon:
                case WindowTypes.QUATREFOIL_BOTTOM_RADIUS:
                    if (window.Facing == FacingTypes.None)
                    {
                        if (SourceGlass.StartX < window.StartX + window.Width / 2)
                        {
                            Facing = FacingTypes.Left;
                        }
                        else
                        {
                            Facing = FacingTypes.Right;
                        }
                    }
                    else
                    {
                        Facing = window.Facing;
                    }
                    break;
                default:
                    Facing = FacingTypes.None;
                    break;
            }
        }

        /// <summary>
        /// The radius of peak: the window's Radius_Of_Peak dimension, else for the bottom radius
        /// corner shapes its left corner stile radius; a bottom left radius corners window always
        /// takes Height - Width / 2. 0 when nothing applies.
        /// </summary>
        private float GetRPO()
        {
            float result = 0;
            if (window.Dimensions.FindByType(MeasurementTypes.Radius_Of_Peak) != null)
            {
                result = window.Dimensions.FindByType(MeasurementTypes.Radius_Of_Peak).Value;
            }
            else if (window.WindowType == WindowTypes.BOTTOM_LEFT_RADIUS_CORNERS || window.WindowType == WindowTypes.BOTTOM_RIGHT_RADIUS_CORNERS)
            {
                if (window.Dimensions.FindByType(MeasurementTypes.Radius_of_Left_Corner_Stiles) != null)
                {
                    result = window.Dimensions.FindByType(MeasurementTypes.Radius_of_Left_Corner_Stiles).Value;
                }
            }
            if (window.WindowType == WindowTypes.BOTTOM_LEFT_RADIUS_CORNERS)
            {
                result = window.Height - window.Width / 2;
            }
            return result;
        }

        /// <summary>A count worked from float answers, as a lite count takes it (the nearest whole number, ties to even).</summary>
        private static int Whole(float value)
        {
            return (int)Math.Round((double)value);
        }

        /// <summary>
        /// The number of lites across and up the glass, from its radius bars, hub type and lower
        /// rectangle answers, by glass shape. A shape not listed leaves both counts as passed.
        /// </summary>
        private void GetNumberLitesWideHigh(Glass oGlass, ref int NumLitesWide, ref int NumLitesHigh, ref JoineryInfo JoineryT)
        {
            WindowTypes WindowType = default;
            FacingTypes Facing = default;
            GetGlassShape(oGlass, ref WindowType, ref Facing);
            QuestionList Q = oGlass.Questions;
            switch (WindowType)
            {
                case WindowTypes.sbwBullNose:
                case WindowTypes.sbwEyebrow:
                case WindowTypes.sbwEyebrowEndCutOff:
                case WindowTypes.sbwEyebrowTopCutOff:
                case WindowTypes.sbwEndCutOff:
                case WindowTypes.sbwEndCutOffSD:
                case WindowTypes.sbwTopCutOff:
                case WindowTypes.sbwTopCutOffSD:
                case WindowTypes.sbwTrapezoid:
                    // An open hub gives 2n+1 lites across, any other hub 2n+2.
                    if (Q["Hub Type"].CurrentStringValue == "Open Hub")
                    {
                        NumLitesWide = Whole(Q["Number Of Radius Bars"].CurrentFloatValue * 2 + 1);
                    }
                    else
                    {
                        NumLitesWide = Whole(Q["Number Of Radius Bars"].CurrentFloatValue * 2 + 2);
                    }
                    if (WindowType == WindowTypes.sbwEyebrow || WindowType == WindowTypes.sbwBullNose)
                    {
                        if (Q["Radius Bar Type"] != null && Q["Radius Bar Type"].CurrentStringValue == "Elliptical")
                        {
                            NumLitesHigh = NumLitesWide;
                        }
                    }
                    else if (WindowType == WindowTypes.sbwTopCutOff || WindowType == WindowTypes.sbwEndCutOff)
                    {
                        NumLitesHigh = Whole(Q["Number Of Radius Bars"].CurrentFloatValue + 1);
                    }
                    break;

                case WindowTypes.sbwSemicircleSD:
                case WindowTypes.sbwQuarterEllipseSD:
                case WindowTypes.sbwExpandible:
                case WindowTypes.sbwQuarterCircleSD:
                    // A ladder without bottom horizontal bars is always 3 lites across. GP10's joinery
                    // has no centre- or line-parallel wide/high reference, so a lower rectangle leaves
                    // the count across as passed.
                    if (JoineryT.PatternTypeInfo == PatternType.Ladder & Strings.InStr(Q["Horizontal Bars"].CurrentStringValue, "Bottom") == 0)
                    {
                        NumLitesWide = 3;
                    }
                    else if (Q["Lower Rectangle Pattern"].CurrentStringValue == "Yes")
                    {
                    }
                    else if (Q["Number Of Radius Bars"].CurrentFloatValue > 0)
                    {
                        if (Q["Hub Type"].CurrentStringValue == "Open Hub")
                        {
                            NumLitesWide = Whole(Q["Number Of Radius Bars"].CurrentFloatValue * 2 + 1);
                        }
                        else
                        {
                            NumLitesWide = Whole(Q["Number Of Radius Bars"].CurrentFloatValue * 2 + 2);
                        }
                    }
                    // Without a lower rectangle there are no lites up; quarter shapes add one to Number High.
                    if (Q["Lower Rectangle Pattern"].CurrentStringValue == "Yes")
                    {
                        NumLitesHigh = Whole(Q["Number High"].CurrentFloatValue);
                        switch (WindowType)
                        {
                            case WindowTypes.sbwExpandible:
                                NumLitesHigh = NumLitesHigh + Whole(Q["Number Of Radius Bars"].CurrentFloatValue + 1);
                                break;
                            case WindowTypes.sbwQuarterCircleSD:
                            case WindowTypes.sbwQuarterEllipseSD:
                                NumLitesHigh = NumLitesHigh + 1;
                                break;
                        }
                    }
                    else
                    {
                        NumLitesHigh = 0;
                    }
                    break;

                case WindowTypes.sbwDome:
                case WindowTypes.sbwPalladianStyle:
                case WindowTypes.sbwTriangleDomeTopCutOff:
                    NumLitesWide = Whole(Q["Number Of Radius Bars"].CurrentFloatValue + 1);
                    NumLitesHigh = Whole(Q["Number Of Radius Bars"].CurrentFloatValue + 1);
                    break;

                case WindowTypes.sbwTriangleEndCutOff:
                case WindowTypes.sbwTriangleTopCutOff:
                case WindowTypes.sbwTriangle:
                    if (JoineryT.PatternTypeInfo == PatternType.Ladder & Strings.InStr(Q["Horizontal Bars"].CurrentStringValue, "Bottom") == 0)
                    {
                        NumLitesWide = 2;
                        NumLitesHigh = Whole(Q["Number High"].CurrentFloatValue);
                        NumLitesHigh = NumLitesHigh + Whole(Q["Number Of Radius Bars"].CurrentFloatValue + 1);
                    }
                    else if (Q["Lower Rectangle Pattern"].CurrentStringValue == "Yes")
                    {
                        NumLitesHigh = Whole(Q["Number High"].CurrentFloatValue);
                        NumLitesHigh = NumLitesHigh + Whole(Q["Number Of Radius Bars"].CurrentFloatValue + 1);
                    }
                    else
                    {
                        // With no lower rectangle a triangle is square: n + 1 lites each way.
                        NumLitesWide = Whole(Q["Number Of Radius Bars"].CurrentFloatValue + 1);
                        NumLitesHigh = NumLitesWide;
                    }
                    break;
            }
        }

        /// <summary>
        /// The number of custom specify questions to show across and up the glass: its lite counts,
        /// less what its "Custom Specify Type" answers need no question for. ShouldBeVisble tells
        /// whether that specify type question is shown.
        /// </summary>
        private void GetNumberCSQuestionsVisibleWideHigh(Glass oGlass, ref int NumVisQWide, ref int NumVisQHigh, JoineryInfo JoineryI, ref bool ShouldBeVisble)
        {
            GetNumberLitesWideHigh(oGlass, ref NumVisQWide, ref NumVisQHigh, ref JoineryI);
            QuestionList Q = oGlass.Questions;
            string SpecifyType = Q["Custom Specify Type"].CurrentStringValue;
            ShouldBeVisble = Q["Custom Specify Type"].Visible;
            switch (SpecifyType)
            {
                // Baseline coordinates need one answer per interior bar.
                case "CL Coordinates from OS Glass (Baseline)":
                case "CL Coordinates from OS Unit":
                    NumVisQWide = NumVisQWide - 1;
                    break;
                case "CL Coordinates from OS Glass (Continuous)":
                case "CL Coordinates from OS Unit (Continuous)":
                case "Daylight Opening":
                case "Daylight Opening (Left to Right, Top to Bottom)":
                    switch (oGlass.GlassShape)
                    {
                        case WindowTypes.sbwEndCutOff:
                        case WindowTypes.sbwSemicircleSD:
                        case WindowTypes.sbwEndCutOffSD:
                        case WindowTypes.sbwTriangle:
                        case WindowTypes.sbwFullEllipseSD:
                        case WindowTypes.sbwDome:
                        case WindowTypes.sbwEyebrow:
                        case WindowTypes.sbwFullEllipse:
                        case WindowTypes.sbwTrapezoid:
                        case WindowTypes.sbwBullNose:
                            // A single lite has no interior bar to place.
                            if (NumVisQWide == 1)
                            {
                                NumVisQWide = 0;
                            }
                            break;
                    }
                    break;
                case "Hub(s) Width":
                case "Outside to Outside":
                    switch (oGlass.GlassShape)
                    {
                        case WindowTypes.sbwTopCutOff:
                        case WindowTypes.sbwQuarterCircleSD:
                        case WindowTypes.sbwTopCutOffSD:
                        case WindowTypes.sbwQuarterEllipseSD:
                        case WindowTypes.sbwQuarterEllipse:
                        case WindowTypes.sbwEyebrowTopCutOff:
                        case WindowTypes.sbwExpandible:
                        case WindowTypes.sbwDoubleCircle:
                            NumVisQWide = NumVisQWide - 1;
                            break;
                        default:
                            // These answers cover half of a symmetric pattern: 7 or 8 lites give 3 questions.
                            if (NumVisQWide % 2 == 1)
                            {
                                NumVisQWide = (NumVisQWide - 1) / 2;
                            }
                            else
                            {
                                NumVisQWide = (NumVisQWide / 2) - 1;
                            }
                            break;
                    }
                    break;
            }

            // With a lower rectangle, the questions up follow the rectangle's own specify type.
            if (Q["Lower Rectangle Specify Type"] != null && ((SpecifyType == "Hub(s) Width" | SpecifyType == "Outside to Outside") & Q["Lower Rectangle Pattern"].CurrentStringValue == "Yes"))
            {
                SpecifyType = Q["Lower Rectangle Specify Type"].CurrentStringValue;
            }

            switch (SpecifyType)
            {
                case "CL Coordinates from OS Glass (Baseline)":
                case "CL Coordinates from OS Unit":
                    NumVisQHigh = NumVisQHigh - 1;
                    break;
                case "Hub(s) Width":
                case "Outside to Outside":
                    NumVisQHigh = 0;
                    switch (oGlass.GlassShape)
                    {
                        case WindowTypes.sbwFullEllipseSD:
                        case WindowTypes.sbwFullEllipse:
                            // An elliptical radius bar pattern asks as many questions up as across.
                            if (Q["Radius Bar Type"].CurrentStringValue == "Elliptical")
                            {
                                NumVisQHigh = NumVisQWide;
                            }
                            break;
                    }
                    break;
            }
            if (window.WindowType == WindowTypes.sbwEllipseSD && Q["Additional Rectangle Options"] != null && Q["Additional Rectangle Options"].Visible
                && Strings.InStr(Q["Additional Rectangle Options"].CurrentStringValue, "Perim") > 0 && Q["Lower Rectangle Pattern"].CurrentStringValue == "Yes")
            {
                // The perimeter rectangle option adds two positions across.
                NumVisQWide = NumVisQWide + 2;
            }
        }

        /// <summary>Gives the question its first acceptable visible answer where its own is not (GrillePatternHelperFunctions).</summary>
        private void ValidateCurrentAnswer(Question oQ)
        {
            GrillePatternHelperFunctions.ValidateCurrentAnswer(oQ);
        }
    }
}
