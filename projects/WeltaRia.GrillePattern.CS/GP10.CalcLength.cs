/*
 * Serves the GP10 grille pattern with several kinds of helpers: plane-geometry math, filtering of
 * spoke-count answers by glass shape, building a JoineryInfo of joinery defaults, choosing
 * standard sunburst counts from window size and material, and reading a question's current backend
 * value. GetJoineryType is the main path. It reads the bar size through
 * GetQuestionCurrentBackEndValue and maps the glass to an effective shape with
 * GetFENMEROGlassShape. It then sets defaults by shape and by Grilleapp.GAI, and relabels and
 * locks questions on every glass in glass. Finally it passes one JoineryInfo through the Set...
 * and Standard... helpers in a fixed order before its closing overrides.
 */
using System;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;
using System.Diagnostics;
using System.Runtime.InteropServices;

namespace WeltaRia.GrillePattern
{
    public partial class GP10 : clsGrillePattern
    {

        /// <summary>
        /// Euclidean distance between (sx1, sy1) and (sx2, sy2), computed in double and narrowed to
        /// float; for example (0,0) to (3,4) gives sqrt(9 + 16) = 5.
        /// </summary>
        private float CalcLength(float sx1, float sy1, float sx2, float sy2)
        {
            return System.Convert.ToSingle(Math.Sqrt(Math.Pow((sx1 - sx2), 2) + Math.Pow((sy1 - sy2), 2)));
        }

        /// <summary>
        /// Gives the slope dM and intercept dB of the line y = dM·x + dB through the two points,
        /// for example (0,1) and (2,5) give dM = 4 / 2 = 2 and dB = 1 - 2·0 = 1. With equal x
        /// values the float division yields infinity or NaN rather than throwing, which is why
        /// Calculate_Perpendicular_Distance screens out near-vertical lines before calling.
        /// </summary>
        private void Calculate_m_b(float sStartx, float sStarty, float sEndX, float sEndY, ref double dM, ref double dB)
        {
            try
            {
                // Both operands are float, so the slope is computed in float precision and only
                // then widened into the double ref argument.
                dM = (sStarty - sEndY) / (sStartx - sEndX);
                dB = sStarty - (dM * sStartx);
            }
            catch (Exception ex)
            {
            }
        }

        /// <summary>
        /// Distance from the point (sX, sY) to the infinite line through the two given points, not
        /// to the segment, using |y - m·x - b| / sqrt(m² + 1). For example, the line (0,0)-(2,2)
        /// has m = 1 and b = 0, so the point (0,2) is |2 - 0 - 0| / sqrt(2) ≈ 1.414 away.
        /// </summary>
        private double Calculate_Perpendicular_Distance(double dLineStartX, double dLineStartY, double dLineEndX, double dLineEndY, double sX, double sY)
        {

            double dB = 0;
            double dPerpendicular_Distance = 0;
            double dM = 0;

            // A line whose end x values differ by less than 0.001 counts as vertical, and the
            // distance is just the horizontal gap; for example, the line from (3,0) to (3,10) and
            // the point (5,7) give 2.
            if (Math.Abs(dLineStartX - dLineEndX) < 0.001)
            {
                dPerpendicular_Distance = Math.Abs(sX - dLineStartX);
            }
            else
            {
                // The coordinates are narrowed to float for Calculate_m_b, so slope and intercept
                // carry float precision even though the distance formula below works in double.
                Calculate_m_b((float)dLineStartX,(float) dLineStartY, (float)dLineEndX, (float)dLineEndY, ref dM, ref dB);
                dPerpendicular_Distance = Math.Abs(sY - (dM * sX) - dB) / Math.Sqrt(Math.Pow(dM, 2) + 1);
            }

            return dPerpendicular_Distance;
        }

        private object CustomerSpecificQuestionChangeLogic(Question changedquestion, Question origquestion)
        {
            object returnVal = null;
            return returnVal;
        }


        /// <summary>
        /// Reports production maximums through the ref arguments: 10 wide, 10 high and 4 radius
        /// bars. When the "Number of Spokes" question is visible, it also limits that question's
        /// visible answers to the spoke counts allowed for oGlass.GlassShape, and moves the current
        /// answer if the current one was hidden.
        /// </summary>
        private void GetCompanyMaximums(Glass oGlass, ref int NumberWide, ref int NumberHigh, ref int NumberOfRadiusBars)
        {

            // ten wide by ten high maximum production size
            NumberWide = 10;
            NumberHigh = 10;
            NumberOfRadiusBars = 4;
            Answer oAns;

            {
                //Make the default hidden here; 
                {
                    // Filters the shapes to only do Exact Matches to the spoke #'s correct for the shape...
                    Question oQ = oGlass.Questions["Number of Spokes"];

                    // A hidden spoke question is left untouched, answers and current answer
                    // included.
                    if (oQ.Visible)
                    {
                        // Every answer is hidden first, so only the values re-shown by the shape
                        // switch stay selectable; a shape missing from the switch ends with no
                        // answer visible.
                        oQ.HideAllAnswers();

                        switch (oGlass.GlassShape)
                        {

                            case WindowTypes.Circle:
                            case WindowTypes.QuarterRound:
                                foreach (Answer tempLoopVarOAns in oQ.Answers)
                                {
                                    oAns = tempLoopVarOAns;
                                    // Any answer whose value is 1 through 8 is made visible; other
                                    // spoke counts stay hidden.
                                    switch (oAns.FloatValue)
                                    {
                                        case 1:
                                        case 2:
                                        case 3:
                                        case 4:
                                        case 5:
                                        case 6:
                                        case 7:
                                        case 8:
                                            oAns.Visible = true;
                                            break;
                                    }
                                }
                                break;
                            case WindowTypes.TriangleRectangleChecked:
                            case WindowTypes.GableRectangle_Checked:
                                foreach (Answer tempLoopVarOAns in oQ.Answers)
                                {
                                    oAns = tempLoopVarOAns;
                                    switch (oAns.FloatValue)
                                    {
                                        case 1:
                                        case 2:
                                        case 3:
                                        case 4:
                                        case 5:
                                        case 6:
                                        case 7:
                                        case 8:
                                            oAns.Visible = true;
                                            break;
                                    }
                                }
                                break;
                            // Cathedral glass allows only 4, 6, 8 or 12 spokes, plus 16 unless GAI
                            // is 10.
                            case WindowTypes.Cathedral_Checked:
                                foreach (Answer tempLoopVarOAns in oQ.Answers)
                                {
                                    oAns = tempLoopVarOAns;
                                    switch (oAns.FloatValue)
                                    {
                                        case 4:
                                        case 6:
                                        case 8:
                                        case 12:
                                            oAns.Visible = true;
                                            break;
                                        case 16:
                                            // A count of 16 is offered only when Grilleapp.GAI is
                                            // not 10.
                                            if (Grilleapp.GAI != 10)
                                            {
                                                oAns.Visible = true;
                                            }
                                            break;
                                    }
                                }
                                break;
                            // Bow windows follow the same 4, 6, 8, 12 and conditional-16 rule as
                            // Cathedral.
                            case WindowTypes.BowWindow_Checked:
                                foreach (Answer tempLoopVarOAns in oQ.Answers)
                                {
                                    oAns = tempLoopVarOAns;
                                    switch (oAns.FloatValue)
                                    {
                                        case 4:
                                        case 6:
                                        case 8:
                                        case 12:
                                            oAns.Visible = true;
                                            break;
                                        case 16:
                                            if (Grilleapp.GAI != 10)
                                            {
                                                oAns.Visible = true;
                                            }
                                            break;
                                    }
                                }
                                break;
                            case WindowTypes.Hexagon_Checked:
                            case WindowTypes.Hexagon_Rectangle_Checked:
                                foreach (Answer tempLoopVarOAns in oQ.Answers)
                                {
                                    oAns = tempLoopVarOAns;
                                    switch (oAns.FloatValue)
                                    {
                                        case 1:
                                        case 2:
                                        case 3:
                                        case 4:
                                        case 5:
                                        case 6:
                                        case 7:
                                        case 8:
                                            oAns.Visible = true;
                                            break;
                                    }
                                }
                                break;
                            case WindowTypes.Demicircle:
                            case WindowTypes.TriRect:
                                foreach (Answer tempLoopVarOAns in oQ.Answers)
                                {
                                    oAns = tempLoopVarOAns;
                                    switch (oAns.FloatValue)
                                    {
                                        case 1:
                                        case 2:
                                        case 3:
                                        case 4:
                                        case 5:
                                        case 6:
                                        case 7:
                                        case 8:
                                            oAns.Visible = true;
                                            break;
                                    }
                                }
                                break;
                            // DemicircleBow allows at most 4 spokes, so answers 5 to 8 stay hidden
                            // here although Demicircle allows them.
                            case WindowTypes.DemicircleBow:
                                foreach (Answer tempLoopVarOAns in oQ.Answers)
                                {
                                    oAns = tempLoopVarOAns;
                                    switch (oAns.FloatValue)
                                    {
                                        case 1:
                                        case 2:
                                        case 3:
                                        case 4:
                                            oAns.Visible = true;
                                            break;
                                    }
                                }
                                break;
                            // These five shapes share the 1-to-4 limit.
                            case WindowTypes.GableRectangleArch:
                            case WindowTypes.Half_Round:
                            case WindowTypes.Oriel:
                            case WindowTypes.EightSided_Checked:
                            case WindowTypes.EightSidedRectangle_Checked:
                                foreach (Answer tempLoopVarOAns in oQ.Answers)
                                {
                                    oAns = tempLoopVarOAns;
                                    switch (oAns.FloatValue)
                                    {
                                        case 1:
                                        case 2:
                                        case 3:
                                        case 4:
                                            oAns.Visible = true;
                                            break;
                                    }
                                }
                                break;
                        }
                        // Looks the current answer up by backend name in the same collection so
                        // its visibility after filtering can be read.
                        oAns = oQ.Answers[oQ.CurrentAnswer.BackendName];
                        if (!oAns.Visible)
                        {
                            // The first visible answer in collection order becomes current and the
                            // method returns at once; if none is visible the current answer is
                            // left as it was.
                            foreach (Answer tempLoopVarOAns in oQ.Answers)
                            {
                                oAns = tempLoopVarOAns;
                                if (oAns.Visible)
                                {
                                    oQ.CurrentAnswer = oAns;
                                    return;
                                }
                            }
                        }

                    }
                }
            }



        }

        /// <summary>
        /// Builds a fresh JoineryInfo for oGlass. It starts from equal-angle spokes, marks
        /// elliptical bars valid for some effective shapes unless the bar size rules them out, and
        /// uses equal arc lengths for a circle. It sets lower-rectangle validity from
        /// window.WindowType and surround offsets for GAI 5. It relabels questions on all glass,
        /// then runs the settings helpers and applies fixed final values.
        /// </summary>
        private JoineryInfo GetJoineryType(Glass oGlass)
        {

            string barsize;
            JoineryInfo TempJI = new JoineryInfo();


            //Get Default values from Constants.
            TempJI.SpokeAngleType = SpokeAngleType.EqualAngle;

            string strStringValue = "";
            // The visibility check makes this return "" when the bar size question is missing, or
            // is hidden and not forced; then none of the Contains tests below match and elliptical
            // bars stay valid.
            barsize = GetQuestionCurrentBackEndValue(Grilleapp.Questions["Bar Size"], true, ref strStringValue);

            // The shape used for joinery comes from GetFENMEROGlassShape, so a shape with its lower
            // rectangle turned off is treated as its plain shape. The lower-rectangle switch
            // further down instead tests window.WindowType as it stands.
            WindowTypes iWindowType = GetFENMEROGlassShape(oGlass, window);

            switch (iWindowType)
            {

                case WindowTypes.Circle:
                case WindowTypes.QuarterRound:
                case WindowTypes.EightSided_Checked:
                case WindowTypes.EightSidedRectangle_Checked:
                // For these five effective shapes elliptical bars are allowed unless the bar size
                // text contains 1" Profile, 3/4" Profile or 5/8" Flat.
                case WindowTypes.BowWindow_Checked:

                    TempJI.EllipticalBarValid = true;

                    // Contains matches substrings, so any bar size name that includes one of these
                    // phrases disables elliptical bars.
                    if ((barsize.Contains("1\" Profile") | barsize.Contains("3/4\" Profile")))
                    {
                        TempJI.EllipticalBarValid = false;
                    }
                    else if (barsize.Contains("5/8\" Flat"))
                    {
                        TempJI.EllipticalBarValid = false;
                    }

                    break;
            }

            // Set the equal arch lengths for circle
            if (iWindowType == WindowTypes.Circle)
            {
                // A circle replaces the default equal-angle spacing with spokes that cut equal arc
                // lengths.
                TempJI.SpokeAngleType = SpokeAngleType.EqualArchLengths;
            }

            // All joinery types allowed?
            TempJI.SpokeJoinery = SpokeJoinery.StandardSpoke;

            // Add the lower -  Arches allow it - all other do not.
            switch (window.WindowType)
            {
                // For example, a QuarterRound glass whose Lower Rectangle Pattern is "No" has
                // Circle as iWindowType, and so gets equal arc lengths above, yet still gets
                // LowerRectangleYes_NoValid set here.
                case WindowTypes.TriRect:
                case WindowTypes.GableRectangleArch:
                case WindowTypes.TriangleRectangleChecked:
                case WindowTypes.Half_Round:
                case WindowTypes.QuarterRound:
                case WindowTypes.EightSidedRectangle_Checked:
                case WindowTypes.Hexagon_Rectangle_Checked:
                    TempJI.LowerRectangleYes_NoValid = true;
                    break;

            }

            //Make sure we have the min DLO height on the legs to start.
            TempJI.LowerRectangleMinimumDLOLegHeight = TempJI.MinDLODistance;

            // Always allow to specify.
            TempJI.CustomSpecifyValid = true;

            // LIGHTSPEED FOOTMARK DEFAULTS

            if (Grilleapp.GAI == 5)
            {

                //Making all the turn down 11/32.
                TempJI.SurroundSettings.HasSurround = true;
                // 11/32 = 0.34375; the three surround offsets, the three surround widths and both
                // LightSpeed offsets all take this one value.
                TempJI.SurroundSettings.SurroundHeadOffsetfromDLO = 11f / 32f;
                TempJI.SurroundSettings.SurroundSideOffsetfromDLO = TempJI.SurroundSettings.SurroundHeadOffsetfromDLO;
                TempJI.SurroundSettings.SurroundSillOffsetfromDLO = TempJI.SurroundSettings.SurroundHeadOffsetfromDLO;
                TempJI.SurroundSettings.SurroundHeadWidth = TempJI.SurroundSettings.SurroundHeadOffsetfromDLO;
                TempJI.SurroundSettings.SurroundSideWidth = TempJI.SurroundSettings.SurroundHeadOffsetfromDLO;
                TempJI.SurroundSettings.SurroundSillWidth = TempJI.SurroundSettings.SurroundHeadOffsetfromDLO;
                TempJI.LightSpeedHeightOffset = TempJI.SurroundSettings.SurroundHeadOffsetfromDLO;
                TempJI.LightSpeedWidthOffset = TempJI.LightSpeedHeightOffset;
            }

            // Set labels, default divisions settings...
            foreach (Glass oG in glass)
            {

                // Change the design divisions text
                oG.Questions["Grille Division Type"].Answers["Typical"].DisplayName = "Standard Default Division";
                // The loop covers every glass in glass, not only oGlass, so each call relabels and
                // locks questions across the whole window.
                oG.Questions["Grille Division Type"].Answers["Custom"].DisplayName = "Specify Division";
                oG.Questions["Grille Division Type"].Answers["Custom Specify"].DisplayName = "Specify Division & Bar Placement";

                // Closed and Split hubs are hidden on every glass. Solid Hub is also hidden when
                // GAI is 10, unless the series name contains one of the two tested names and the
                // bar size is exactly 5/8" Flat or 3/4" Profile. These are equality tests, unlike
                // the Contains tests above.
                oG.Questions["Hub Type"].Answers["Closed Hub"].Visible = false;
                oG.Questions["Hub Type"].Answers["Split Hub"].Visible = false;
                if ((Grilleapp.GAI == 10) && !((window.SeriesName.Contains("Latitude") | window.SeriesName.Contains("Windquest")) && (barsize == "5/8\" Flat" | barsize == "3/4\" Profile")))
                {
                    oG.Questions["Hub Type"].Answers["Solid Hub"].Visible = false;
                }

                // The prefix is added only when the display name lacks it, so repeated calls turn
                // "Number of Lites" into "Debug Only: Number of Lites" once rather than stacking
                // prefixes.
                string GPerrorPrefix = "Debug Only: ";
                //Label the number of lites questions as tools for derailing.
                Question Qlite;
                // The four lite-count questions each get the same prefix and both locks; a null
                // result for any of them skips only that question.
                Qlite = oG.Questions["Number of Lites"];
                if (Qlite != null)
                {
                    if (!Qlite.DisplayName.Contains(GPerrorPrefix))
                    {
                        Qlite.DisplayName = GPerrorPrefix + Qlite.DisplayName;
                    }
                    Qlite.Locked = true;
                    Qlite.CommonLocked = CommonLock.Locked;
                }


                Qlite = oG.Questions["Number of Rectangle Lites"];
                if (Qlite != null)
                {
                    if (!Qlite.DisplayName.Contains(GPerrorPrefix))
                    {
                        Qlite.DisplayName = GPerrorPrefix + Qlite.DisplayName;
                    }
                    Qlite.Locked = true;
                    Qlite.CommonLocked = CommonLock.Locked;

                }

                Qlite = oG.Questions["Number of Radius Lites"];
                if (Qlite != null)
                {
                    if (!Qlite.DisplayName.Contains(GPerrorPrefix))
                    {
                        Qlite.DisplayName = GPerrorPrefix + Qlite.DisplayName;
                    }
                    Qlite.Locked = true;
                    Qlite.CommonLocked = CommonLock.Locked;

                }
                Qlite = oG.Questions["Number of Spider Lites"];
                if (Qlite != null)
                {
                    if (!Qlite.DisplayName.Contains(GPerrorPrefix))
                    {
                        Qlite.DisplayName = GPerrorPrefix + Qlite.DisplayName;
                    }
                    Qlite.Locked = true;
                    Qlite.CommonLocked = CommonLock.Locked;

                }

            }

            // The helpers all work on the same TempJI in this order. SetSpringlineBarSettings sets
            // LowerRectangleMinimumDLOLegHeight to 6, replacing the MinDLODistance value assigned
            // earlier.
            SetSpringlineBarSettings(ref TempJI, oGlass, window);

            SetSolidHubSettings(oGlass, ref TempJI);

            SetRadiusSpokeSettings(ref TempJI, oGlass, window);

            StandardSpokeAngles(oGlass, window, ref TempJI);

            StandardHubSettings(ref TempJI, oGlass, window);

            // These assignments come after the helpers, so whatever the helpers put in these four
            // fields is replaced here.
            TempJI.CustomSpecifyRounding = RoundEnum.NoRound;
            TempJI.EllipticalCalculationMethod = EllipticalCalculationOptions.RotatedPlyCurve;
            TempJI.EyebrowRadiusDivisionType = RadiusDivisionType.EqualDivision;
            TempJI.EyebrowMultiplier = 1.0f;
            switch (iWindowType)
            {
                // Only an effective Half_Round gets Standard eyebrow division; a Half_Round glass
                // with Lower Rectangle Pattern "No" maps to Oriel and keeps EqualDivision.
                case WindowTypes.Half_Round:
                    TempJI.EyebrowRadiusDivisionType = RadiusDivisionType.Standard;
                    break;
            }
            return TempJI;

        }

        /// <summary>
        /// Decides whether the window has a standard sunburst layout. It returns true after filling
        /// NumSpokes, NumRadius and HubType, and for some shapes zeroes NumWide and NumHigh or sets
        /// StdRadiusType. It returns false when the shape, size or material has no standard,
        /// leaving outputs not yet assigned unchanged. Of the optional strings only StdRadiusType
        /// is written. For TriRect it can also change the glass's Lower Rectangle Pattern answer.
        /// </summary>
        private bool SetSunburstStandards(Glass oGlass, ref int NumWide, ref int NumHigh, ref int NumRadius, ref int NumSpokes, ref HubType HubType, [Optional()]
                                                       [DefaultParameterValue("")]
                                                       ref string SpokeConfig, [Optional()]
                                                       [DefaultParameterValue("Top & Bottom")]
                                                       ref string HorizontalBars, [Optional()]
                                                       [DefaultParameterValue("")]
                                                       ref string StdRadiusType, [Optional()]
                                                       [DefaultParameterValue("")]
                                                       ref string strAdditionalRectOptions)
        {

            bool isVinyl;
            HubType tempHubType;
            int rbase;
            string sSketchCallHeight;
            string sSketchCallWidth;
            float totalheight;
            float totalwidth;
            WindowTypes sWindowType;

            // Size and shape come from the window, not from oGlass.
            totalwidth = window.Width;
            totalheight = window.Height;
            sWindowType = window.WindowType;
            sSketchCallHeight = "";
            // The call height and width display strings stay "" when the dimension or its current
            // answer is absent; they are compared only in the bow window case.
            if (window.Dimensions["Call Height"] != null && window.Dimensions["Call Height"].CurrentAnswer != null)
            {
                sSketchCallHeight = window.Dimensions["Call Height"].CurrentAnswer.DisplayName;
            }
            sSketchCallWidth = "";
            if (window.Dimensions["Call Width"] != null && window.Dimensions["Call Width"].CurrentAnswer != null)
            {
                sSketchCallWidth = window.Dimensions["Call Width"].CurrentAnswer.DisplayName;
            }
            // Vinyl is decided by the library's "IsVinyl" custom condition for this window.
            isVinyl = CallCustomConditionLibrary("IsVinyl", (Window)window);
            // Solid hub with a radius base of 0 is the starting point. For GAI 5 the hub stays
            // solid with base 0.
            tempHubType = HubType.SolidHub;
            rbase = 0;
            if ((window.Grilleapp.GAI == 5 && !(sWindowType == WindowTypes.Cathedral_Checked || sWindowType == WindowTypes.BowWindow_Checked)))
            {
                tempHubType = HubType.SolidHub;
                rbase = 0;
            }
            // GAI 10 on non-vinyl windows switches to an open hub and a radius base of 1; every
            // case below copies rbase into NumRadius.
            if (window.Grilleapp.GAI == 10 && !isVinyl)
            {
                tempHubType = HubType.OpenHub;
                rbase = 1;
            }

            switch (sWindowType)
            {

                case WindowTypes.DemicircleBow:
                    NumSpokes = 2;
                    NumRadius = rbase;
                    HubType = tempHubType;
                    break;
                case WindowTypes.GableRectangleArch:

                    // Exact float equality: height must be width + 3, for example width 24 and
                    // height 27; width 24 and height 27.01 return false.
                    if (totalheight - 3 == totalwidth && !isVinyl)
                    {
                        NumSpokes = 2;
                        NumRadius = rbase;
                        HubType = tempHubType;
                        NumWide = 0;
                        NumHigh = 0;
                    }
                    else
                    {
                        return false;
                    }
                    break;
                case WindowTypes.QuarterRound:
                    // Only a QuarterRound at most 18 high has a standard, with 5 spokes.
                    if (totalheight <= 18)
                    {
                        NumSpokes = 5;
                        NumRadius = rbase;
                        HubType = tempHubType;
                        NumWide = 0;
                        NumHigh = 0;
                    }
                    else
                    {
                        return false;
                    }
                    break;
                case WindowTypes.Cathedral_Checked:
                    if (isVinyl)
                    {
                        return false;
                    }

                    // Non-vinyl Cathedral always gets 8 spokes; NumWide and NumHigh are not
                    // touched.
                    NumSpokes = 8;
                    NumRadius = rbase;
                    HubType = tempHubType;
                    break;
                case WindowTypes.Demicircle:
                    NumSpokes = 3;
                    NumRadius = rbase;
                    HubType = tempHubType;
                    break;
                case WindowTypes.TriRect:

                    // The width must be exactly twice (height - 3), for example height 21 and
                    // width 36. With Typical division, Lower Rectangle Pattern is set to "No" on a
                    // match and to "Yes" on a mismatch. The mismatch write happens before
                    // returning false, so it persists.
                    if ((totalheight - 3) * 2 == totalwidth && !isVinyl)
                    {
                        NumSpokes = 3;
                        NumRadius = rbase;
                        HubType = tempHubType;
                        NumWide = 0;
                        NumHigh = 0;
                        if (oGlass.Questions["Grille Division Type"].CurrentAnswerBackendName == "Typical")
                        {
                            oGlass.Questions["Lower Rectangle Pattern"].CurrentAnswer = oGlass.Questions["Lower Rectangle Pattern"].Answers["No"];
                        }


                    }
                    else
                    {
                        if (oGlass.Questions["Grille Division Type"].CurrentAnswerBackendName == "Typical")
                        {
                            oGlass.Questions["Lower Rectangle Pattern"].CurrentAnswer = oGlass.Questions["Lower Rectangle Pattern"].Answers["Yes"];
                        }


                        return false;
                    }
                    break;
                case WindowTypes.GableRectangle_Checked:

                    if (isVinyl)
                    {
                        // Vinyl gables need the width to equal twice the height or twice the
                        // height plus 0.5, for example height 20 with width 40 or 40.5; non-vinyl
                        // gables always get 3 spokes.
                        if (totalheight * 2 + 0.5 == totalwidth || totalheight * 2 == totalwidth)
                        {
                            NumSpokes = 3;
                            NumRadius = rbase;
                            HubType = tempHubType;
                        }
                        else
                        {
                            return false;
                        }
                    }
                    else
                    {
                        NumSpokes = 3;
                        NumRadius = rbase;
                        HubType = tempHubType;
                    }

                    break;
                case WindowTypes.TriangleRectangleChecked:


                    // Only vinyl windows exactly 17.5 high qualify; every non-vinyl
                    // TriangleRectangle returns false.
                    if (isVinyl && totalheight == 17.5f)
                    {
                        NumSpokes = 5;
                        NumRadius = rbase;
                        HubType = tempHubType;
                    }
                    else
                    {
                        return false;
                    }
                    break;
                case WindowTypes.BowWindow_Checked:

                    if (isVinyl)
                    {
                        return false;
                    }

                    // Call sizes are matched as exact strings. 1-8 by 2-6 gets 4 spokes, 3-0 by
                    // 4-6 gets 8 spokes with one extra radius bar, and any other size gets 8
                    // spokes; all of them get Elliptical.
                    if (sSketchCallWidth == "1-8" && sSketchCallHeight == "2-6")
                    {
                        NumSpokes = 4;
                        NumRadius = rbase;
                        HubType = tempHubType;
                        StdRadiusType = "Elliptical";
                    }
                    else if (sSketchCallWidth == "2-0" && sSketchCallHeight == "3-0")
                    {
                        NumSpokes = 8;
                        NumRadius = rbase;
                        HubType = tempHubType;
                        StdRadiusType = "Elliptical";
                    }
                    else if (sSketchCallWidth == "3-0" && sSketchCallHeight == "4-6")
                    {
                        NumSpokes = 8;
                        NumRadius = rbase + 1;
                        HubType = tempHubType;
                        StdRadiusType = "Elliptical";
                    }
                    else
                    {
                        NumSpokes = 8;
                        NumRadius = rbase;
                        HubType = tempHubType;
                        StdRadiusType = "Elliptical";
                    }
                    break;
                // Any shape not listed, such as Circle or Hexagon, returns false with no output
                // assigned.
                default:
                    return false;
            }
            return true;
        }

        private void ValidateGAIandGlass()
        {

        }

        private void SetCompanyDefaults(Glass oGlass)
        {
        }

        private object CustomReorderGlass(Window window, GlassList CurrentGlassOrder)
        {
            object returnval = null;
            return returnval;
        }

        /// <summary>
        /// Hands back the default previous-bar list as the result.
        /// </summary>
        private object CustomizePreviousBars(Glass oglass, Window window, GrilleBarList DefaultPrevGBs, JoineryInfo JoineryI)
        {
            return DefaultPrevGBs;
        }

        /// <summary>
        /// Runs the named function of the CSSharedFunctions CustomCondition library through
        /// LibraryObject for this window and converts its result with Visual Basic boolean
        /// conversion.
        /// </summary>
        private bool CallCustomConditionLibrary(string FunctionName, Window oWindow)
        {
            return Conversions.ToBoolean(LibraryObject.RunPKLibraryClassFunction(200, "CSSharedFunctions", "CustomCondition", FunctionName, oWindow));
        }

        #region Retrieve Question Values
        /// <summary>
        /// This overload and the next two locate a question in a window's question group, a
        /// wrapping's question group, or the grille app, then defer to the Question overload. They
        /// return "" when the container or group is null, and then leave strStringValue unchanged.
        /// </summary>
        public string GetQuestionCurrentBackEndValue(AWindow oW, string strQG, string strQ, [Optional] [DefaultParameterValue(false)]
                                                                     bool bCheckVisiblity, [Optional] [DefaultParameterValue("")]
                                                                     ref string strStringValue)
        {
            if (oW == null) return "";
            QuestionGroup oQG = oW.QuestionGroups[strQG];
            if (oQG == null) return "";
            Question oQ = oQG.Questions[strQ];
            return GetQuestionCurrentBackEndValue(oQ, bCheckVisiblity, ref strStringValue);

        }
        public string GetQuestionCurrentBackEndValue(VSAWrapping oWrap, string strQG, string strQ, [Optional] [DefaultParameterValue(false)]
                                                                     bool bCheckVisiblity, [Optional] [DefaultParameterValue("")]
                                                                     ref string strStringValue)
        {
            if (oWrap == null) return "";
            QuestionGroup oQG = oWrap.QuestionGroups[strQG];
            if (oQG == null) return "";
            Question oQ = oQG.Questions[strQ];
            return GetQuestionCurrentBackEndValue(oQ, bCheckVisiblity, ref strStringValue);

        }
        public string GetQuestionCurrentBackEndValue(AGrilleApp oGrilleApp, string strQ, [Optional] [DefaultParameterValue(false)]
                                                                     bool bCheckVisiblity, [Optional] [DefaultParameterValue("")]
                                                                     ref string strStringValue)
        {
            // A grille app with no questions returns "" without attempting the lookup.
            if (oGrilleApp == null || oGrilleApp.Questions.Count <= 0) return "";
            Question oQ = oGrilleApp.Questions[strQ];
            return GetQuestionCurrentBackEndValue(oQ, bCheckVisiblity, ref strStringValue);

        }

        /// <summary>
        /// Validates the current answer, then copies its backend name into strStringValue
        /// regardless of visibility. It returns that name unless bCheckVisiblity is set and the
        /// question is neither visible nor forced. For example, a hidden, unforced question with
        /// the check on returns "", yet strStringValue still holds the name. A null question
        /// returns "" and leaves strStringValue as passed.
        /// </summary>
        public string GetQuestionCurrentBackEndValue(Question oQ, [Optional] [DefaultParameterValue(false)]
                                                                     bool bCheckVisiblity, [Optional] [DefaultParameterValue("")]
                                                                     ref string strStringValue)
        {

            if (oQ != null)
            {
                ValidateCurrentAnswer(oQ);

                strStringValue = oQ.CurrentAnswerBackendName;


                if (bCheckVisiblity)
                {
                    if (oQ.Visible | oQ.CommonLogicValue == CommonLogicValues.Forced)
                        return strStringValue;
                }
                else
                    return strStringValue;

            }
            return "";
        }
        #endregion

        #region VSA-441
        /// <summary>
        /// Works out the effective shape used for joinery. Without glass it is window.Shape. With
        /// glass it starts from the glass shape and, when Lower Rectangle Pattern reads "No", maps
        /// each combined shape to its upper part, for example TriRect to Demicircle.
        /// </summary>
        private WindowTypes GetFENMEROGlassShape(Glass oGlass, AWindow window)
        {

            WindowTypes oWindowType = window.Shape;
            if (oGlass != null)
            {
                oWindowType = oGlass.GlassShape;
                Question oDoSingleSpokeQ = oGlass.Questions["Lower Rectangle Pattern"];
                if (oDoSingleSpokeQ != null)
                {
                    if (oDoSingleSpokeQ.CurrentStringValue == "No")
                    {
                        switch (oWindowType)
                        {
                            case WindowTypes.QuarterRound:
                                {
                                    oWindowType = WindowTypes.Circle;
                                    break;
                                }
                            case WindowTypes.TriangleRectangleChecked:
                                {
                                    oWindowType = WindowTypes.GableRectangle_Checked;
                                    break;
                                }
                            case WindowTypes.Hexagon_Rectangle_Checked:
                                {
                                    oWindowType = WindowTypes.Hexagon_Checked;
                                    break;
                                }
                            case WindowTypes.TriRect:
                                {
                                    oWindowType = WindowTypes.Demicircle;
                                    break;
                                }
                            case WindowTypes.EightSidedRectangle_Checked:
                                {
                                    oWindowType = WindowTypes.EightSided_Checked;
                                    break;
                                }
                            case WindowTypes.Half_Round:
                                {
                                    oWindowType = WindowTypes.Oriel;
                                    break;
                                }
                            case WindowTypes.GableRectangleArch:
                                {
                                    oWindowType = WindowTypes.DemicircleBow;
                                    break;
                                }
                        }
                    }
                }

                // This test uses window.Shape and runs whatever the lower-rectangle answer, so it
                // overrides the mapping above. For example, width 48 and height 24.2 give |24 -
                // 24.2| = 0.2 ≤ 0.25, which makes the glass Demicircle.
                if (window.Shape == WindowTypes.GableRectangle_Checked)
                {
                    const float widthHeightDelta = 0.25f;
                    if (Math.Abs(window.Width / 2 - window.Height) <= widthHeightDelta)
                    {
                        oWindowType = WindowTypes.Demicircle;
                    }
                }

            }
            return oWindowType;
        }

        /// <summary>
        /// Sets the springline bar offset to minus half the bar thickness for every glass shape
        /// except Half_Round, which keeps its current offset. For example, a thickness of 0.75
        /// gives -0.375. It reads oGlass.GlassShape directly rather than the effective shape, so a
        /// Half_Round mapped to Oriel is still skipped.
        /// </summary>
        private void SetSpringlineBarSettings(ref JoineryInfo TempJI, Glass oGlass, AWindow window)
        {
            WindowTypes ofirtGlassType = oGlass.GlassShape;
            switch (ofirtGlassType)
            {
                case WindowTypes.Half_Round:
                    {
                        break;
                    }
                default:
                    {
                        TempJI.SpringlineBarOffset = -(window.Grilleapp.BarThickness / 2.0f);
                        break;
                    }
            }
            // This overwrites any earlier leg height, including the MinDLODistance value
            // GetJoineryType assigned before calling here.
            TempJI.LowerRectangleMinimumDLOLegHeight = 6f;
        }
        #endregion VSA-441
    }
}
