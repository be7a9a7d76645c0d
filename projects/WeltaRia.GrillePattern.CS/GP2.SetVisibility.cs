/*
 * SetVisibility works out, for one glass pane of a grille pattern, which configuration questions
 * and answers are shown, locked or selected. It reads frame and daylight-opening sizes and the
 * pattern joinery settings, derives where the bars sit, and raises any value that falls below the
 * minimum daylight opening. It then narrows the answer sets for vertical and horizontal bars,
 * ladder counts, support bars, spokes, the Frank options and octagon types by glass shape, facing
 * and pattern type. Some steps also write to other panes in the shared glass list, so the first
 * pane drives labels and bar spacing for the rest. It finishes by calling SetAnswerVisibility and
 * ValidateCurrentAnswers on the final state.
 */
using System;
using System.Collections.Generic;
using Microsoft.VisualBasic;

namespace WeltaRia.GrillePattern
{	
    public partial class GP2 : clsGrillePattern
    {
        /// <summary>
        /// Works on oglass but also reads, and in places writes, the class-level glass list, window
        /// and JoineryI. JoineryI is passed by ref to GetDOWidth and GetDOHeight, read for
        /// AllDOsSame and MinDaylightOpening, then reassigned from GetPatternJoineryType twice
        /// further down.
        /// </summary>
        public void SetVisibility(Glass oglass)
        {
            float iFrameHeight=0, oFrameWidth=0, oFrameHeight=0, iFrameWidth=0;
            float openingSize = 0, gridWidthHeight = 0, distanceBetween = 0;
            Answer oAns = null;
            Answer oCenterAns;
            Question oQ = null;
            float overallDimention;
            Question oqLyteSize;
            Question oqQ2 = null;
            bool wasModified = false;
            bool wasDestroyed = false;
            LadderSegs laddsegs = new LadderSegs();
            float gw;
            float MaxNum;
            int iSpokeCount;

            string msg = null;
            // The outer offset and inner size of the opening come back by ref. The radius checks
            // in the horizontal pass use them, and the bar-spacing block overwrites them when
            // setPat is false.
            GetDOWidth(oglass, window, ref oFrameWidth, ref iFrameWidth, ref JoineryI);
            GetDOHeight(oglass, window, ref oFrameHeight, ref iFrameHeight, ref JoineryI);

            bool showResponsive = true;

            // Strings.InStr with a binary compare is case-sensitive and returns 0 when "Custom" is
            // absent, so showResponsive is cleared at the first pane whose division type lacks
            // that word.
            foreach (Glass g in glass)
            {
                oQ = g.Questions["Grille Division Type"];
                if (Strings.InStr(oQ.CurrentStringValue, "Custom", CompareMethod.Binary) == 0)
                {
                    showResponsive = false;
                    break;
                }
            }
            // Both values are read from JoineryI before it is replaced below, so they reflect
            // whatever the GetDO calls left in it. counter holds the pane count for the "None"
            // rule and is reused later as a loop index.
            bool allourDOsAreSame = JoineryI.AllDOsSame;
            int counter = glass.Count;
            int num = 1;


            // MinDOHeight is the lower bound that both bar daylight-opening values are raised to.
            // It is also the base used when the bar spacing has to be pushed out.
            float MinDOHeight = JoineryI.MinDaylightOpening;

            SegmentList segs;
            bool oneOfMany = true;
            // With one pane oneOfMany stays true. With several panes it is true only when oglass
            // is the first list entry. Further down, only panes where it is false get their
            // division type locked under LockMultiDLODivisionType.
            if (glass.Count >= 2)
            {
                if (oglass == (Glass)glass[0])
                {
                    oneOfMany = true;
                }
                else
                {
                    oneOfMany = false;
                }
            }

            // From here the start and end points come from this pane's own pattern settings. start
            // and end are local copies that the Custom Specify answer may override further down,
            // while JoineryI keeps the configured values.
            JoineryI = GetPatternJoineryType(oglass);

            DivisionStartPointEnum start = JoineryI.DivisionStartPoint;
            DivisionType end = JoineryI.DivisionEndPoint;
            HorizontalBarOptions horzoptions = JoineryI.StandardHorzBars;
            VerticalBarOptions vertoptions = JoineryI.StandardVertBars;


            string curAns;
            // The three offsets are negated into CompSettings below. They are also subtracted
            // directly from the bar daylight-opening values in the bar-spacing block.
            float LSWO = JoineryI.LightSpeedWidthOffset;
            float LSSO = JoineryI.LightSpeed_SillOffset;
            float LSHO = JoineryI.LightSpeed_HeadOffset;


            if (start == DivisionStartPointEnum.Based_From_DaylightOpening)
            {
                segs = oglass.DOSegments;
            }
            else if (start == DivisionStartPointEnum.Based_From_Glass)
            {
                segs = oglass.GlassSegments;
            }
            else if (start == DivisionStartPointEnum.Based_From_OS_Frame)
            {
                if (JoineryI.DivisionStartPoint == DivisionStartPointEnum.Based_From_Glass)
                {
                    segs = oglass.GlassSegments;
                }
                else
                {
                    segs = oglass.DOSegments;
                }
            }

            //NEED this when determining the max number of each vertical bar and for the the compsegs
            SegmentList osSegs = new SegmentList();
            // Daylight-opening and OS-frame starts both measure against the DO segments.
            // Glass-based starts, and any other enum value through the default branch, use the
            // glass segments.
            switch (JoineryI.DivisionStartPoint)
            {
                case DivisionStartPointEnum.Based_From_DaylightOpening:
                    osSegs = oglass.DOSegments;
                    break;
                case DivisionStartPointEnum.Based_From_OS_Frame:
                    osSegs = oglass.DOSegments;
                    break;
                case DivisionStartPointEnum.Based_From_Glass:
                default:
                    osSegs = oglass.GlassSegments;
                    break;
            }
            // compsegs is only consulted by the head/sill intersection test in the horizontal pass
            // of the bar loop.
            CompSegment[] compsegs = GetCompSegments(osSegs, oglass.GlassShape, oglass.GlassFacing);

            CompSettings sett = new CompSettings();
            // Each offset is stored negated, so a head offset of 0.25 becomes HeadO = -0.25.
            // CalcCompLengths gets the segments and settings by ref, and its returned array
            // replaces compsegs.
            sett.HeadO = LSHO * -1;
            sett.SideO = LSWO * -1;
            sett.SillO = LSSO * -1;

            compsegs = CalcCompLengths(ref compsegs, ref sett);



            //switch for showing the lockzone None option or not
            bool lockZoneOption = false;

            // Rule for showing "None": a single pane never shows it. In a multi-pane unit every
            // pane but the last shows it. The last pane shows it only if an earlier pane has a
            // division type other than "None". For example, with types None, None, ? the third
            // pane cannot pick None; if the second were Typical it could.
            if (counter == 1)
            {
                lockZoneOption = false;             
            }
            else
            {
                lockZoneOption = true;

                // for the last glass only allow the none option when an earlier glass has a division
                if (oglass.StartX == glass[glass.Count - 1].StartX && oglass.StartY == glass[glass.Count - 1].StartY)
                {
                    lockZoneOption = false;
                    for (int i = 0; i <= glass.Count - 1; i++)
                    {
                        // The scan stops at the entry with oglass's position, so only panes listed
                        // before it are checked.
                        if (oglass.StartX == glass[i].StartX && oglass.StartY == glass[i].StartY)
                        {
                            break;
                        }
                        else if (string.Compare(glass[i].Questions["Grille Division Type"].CurrentStringValue, "None") != 0)
                        {
                            lockZoneOption = true;
                            break;
                        }
                    }
                       

                }
            }

            //if we have the load pattern from, then hide the none option
            if (allourDOsAreSame)
            {
                lockZoneOption = false;
            }

            oglass.Questions["Grille Division Type"].Answers["None"].Visible = lockZoneOption;

            // If "None" has just been hidden but is still the current answer, the first visible
            // answer in collection order replaces it. If no answer is visible, the current answer
            // is left unchanged.
            if (!oglass.Questions["Grille Division Type"].Answers["None"].Visible &&
                string.Compare(oglass.Questions["Grille Division Type"].CurrentStringValue, "None") == 0)
            {
                foreach (Answer ans2 in oglass.Questions["Grille Division Type"].Answers)
                {
                    if (ans2.Visible == true)
                    {
                        oglass.Questions["Grille Division Type"].CurrentAnswer = ans2;
                        break;
                    }
                }
            }

            //if it is the first glass then set its labels
            //this way we are sure that we have set all the labels...
            if (oglass.StartX == ((Glass)glass[0]).StartX & oglass.StartY == ((Glass)glass[0]).StartY)
            {
                bool first = false;
                foreach (Glass g in glass)
                {
                    // With identical openings msg stays null, so every pane gets a null
                    // description. GetGlassDescription is only called when the openings differ.
                    if (!allourDOsAreSame)
                    {
                        msg = GetGlassDescription(g, window.glass, window);
                    }

                    // Strings.Len treats null as 0. first is true for the first pane (num == 1)
                    // and for any pane with a non-empty description. For descriptions "", "A", ""
                    // the flags are true, true, false.
                    if ((Strings.Len(msg) > 0) | (num == 1))
                    {
                        first = true;
                    }

                    SetGlassQuestionDescriptions(g, msg, first);

                    first = false;

                    msg = null;
                    // This simply adds one to num for each pane visited.
                    num = ++num;
                }
            }

            //set the visibility of how the glass line is to be drawn
            oglass.Questions["Grille Division Type"].Visible = true;
            // Custom Specify Type is shown only when the division type is exactly "Custom Specify"
            // (case-sensitive) and the pattern marks that option valid. Every other division type
            // hides it.
            if (string.Compare(oglass.Questions["Grille Division Type"].CurrentStringValue, "Custom Specify") == 0)
            {
                if (JoineryI.CustomSpecifyValid)
                {
                    oglass.Questions["Custom Specify Type"].Visible = true;
                }
                else
                {
                    oglass.Questions["Custom Specify Type"].Visible = false;
                }
            }
            else
            {
                oglass.Questions["Custom Specify Type"].Visible = false;
            }

            if (oglass.Questions["Custom Specify Type"].Visible)
            {
                // Each recognised answer sets the local start and end used by the later size
                // checks. An unrecognised answer keeps the JoineryI values. The spacing block
                // below still tests JoineryI's own start and end, not these locals.
                string ans = oglass.Questions["Custom Specify Type"].CurrentStringValue;
                if (string.Compare(ans, "CL Coordinates from Glass") == 0)
                {
                    start = DivisionStartPointEnum.Based_From_Glass;
                    end = DivisionType.CenterLine;
                }
                else if (string.Compare(ans, "CL Coordinates from OS Unit") == 0)
                {
                    start = DivisionStartPointEnum.Based_From_OS_Frame;
                    end = DivisionType.CenterLine;
                }
                else if (string.Compare(ans, "Daylight Opening") == 0)
                {
                    start = DivisionStartPointEnum.Based_From_DaylightOpening;
                    end = DivisionType.DaylightOpening;
                }
                else if (string.Compare(ans, "CL Coordinates from Daylight Opening") == 0)
                {
                    start = DivisionStartPointEnum.Based_From_DaylightOpening;
                    end = DivisionType.CenterLine;
                }
            }

            bool setPat;

            // setPat is false only for an OS-frame start, after any Custom Specify override. In
            // that case the bar daylight-opening values are derived from the bar spacing here;
            // otherwise they keep their current values and are only raised below.
            // SetDOSizeVisibility also receives this flag.
            if (start == DivisionStartPointEnum.Based_From_OS_Frame)
            {
                setPat = false;
            }
            else
            {
                setPat = true;
            }


            if (!setPat)
            {
                // bs is the grille bar spacing measured from the window edge. For a
                // daylight-opening end, half a bar is removed, so a spacing of 4 with bar
                // thickness 1 gives bs = 3.5.
                float bs = oglass.Questions["Grille Bar Spacing"].CurrentFloatValue;

                if (JoineryI.DivisionEndPoint == DivisionType.DaylightOpening)
                {
                    bs -= Grilleapp.BarThickness / 2;
                }
                // The frame variables are overwritten with this pane's own start and size, taken
                // from the glass or from the daylight opening. This replaces what GetDOWidth and
                // GetDOHeight returned.
                if (JoineryI.DivisionStartPoint == DivisionStartPointEnum.Based_From_Glass)
                {
                    oFrameWidth = oglass.StartX;
                    iFrameWidth = oglass.Width;

                    oFrameHeight = oglass.StartY;
                    iFrameHeight = oglass.Height;

                }
                else
                {
                    oFrameWidth = oglass.DOStartX;
                    iFrameWidth = oglass.DOWidth;

                    oFrameHeight = oglass.DOStartY;
                    iFrameHeight = oglass.DOHeight;

                }

                // oFrameHeight - window.StartY is the gap between the window's StartY edge and
                // this opening. If bs exceeds it, the bar falls inside the opening at bs minus the
                // gap, less the sill offset. With the window at 0, the opening at 2, bs 5 and a
                // sill offset of 0.25, the value is 2.75. The next branch does the same against
                // the far edge, using the head offset.
                if (bs - (oFrameHeight - window.StartY) > 0)
                {
                    oglass.Questions["Horizontal Bar Daylight Opening"].CurrentFloatValue = bs -
                                                            (oFrameHeight - window.StartY);

                    oglass.Questions["Horizontal Bar Daylight Opening"].CurrentFloatValue -= JoineryI.LightSpeed_SillOffset;
                }
                else if (bs - (window.StartY + window.Height - oFrameHeight - iFrameHeight) > 0)
                {
                    oglass.Questions["Horizontal Bar Daylight Opening"].CurrentFloatValue = bs -
                                                            (window.StartY + window.Height - oFrameHeight - iFrameHeight);

                    oglass.Questions["Horizontal Bar Daylight Opening"].CurrentFloatValue -= JoineryI.LightSpeed_HeadOffset;
                }
                else if (oglass.StartX == ((Glass)glass[0]).StartX & oglass.StartY == ((Glass)glass[0]).StartY)
                {
                    // The smaller of the two edge gaps is used. With gaps 2 and 6, MinDOHeight 3
                    // and bar thickness 1, the spacing becomes 3 + 2 + 0.5 = 5.5.
                    if (oFrameHeight - window.StartY < window.StartY + window.Height - oFrameHeight - iFrameHeight)
                    {
                        oglass.Questions["Grille Bar Spacing"].CurrentFloatValue = MinDOHeight + (oFrameHeight - window.StartY) + Grilleapp.BarThickness / 2;
                    }
                    else
                    {
                        oglass.Questions["Grille Bar Spacing"].CurrentFloatValue = MinDOHeight + (window.StartY +
                                                window.Height - oFrameHeight - iFrameHeight) + Grilleapp.BarThickness / 2;
                    }

                    // bs is refreshed so the vertical step below uses the new spacing; here 5.5
                    // gives bs = 5.0. Only this branch refreshes bs.
                    bs = oglass.Questions["Grille Bar Spacing"].CurrentFloatValue - Grilleapp.BarThickness / 2;
                    // Index 0 is skipped because it holds the pane at the first pane's position,
                    // which was just set; every other pane receives the same spacing.
                    for (int bsc = 1; bsc <= glass.Count - 1; bsc++)
                    {
                        glass[bsc].Questions["Grille Bar Spacing"].CurrentFloatValue = oglass.Questions["Grille Bar Spacing"].CurrentFloatValue;
                    }
                }
                else
                {
                    // The first pane's stored horizontal value is copied and then the sill offset
                    // is subtracted for this pane.
                    oglass.Questions["Horizontal Bar Daylight Opening"].CurrentFloatValue = ((Glass)glass[0]).Questions["Horizontal Bar Daylight Opening"].CurrentFloatValue;

                    oglass.Questions["Horizontal Bar Daylight Opening"].CurrentFloatValue -= JoineryI.LightSpeed_SillOffset;

                }


                // The vertical value follows the same two edge tests as the horizontal one, using
                // the width offset for both edges. If bs is not larger than either gap, it simply
                // copies the horizontal value.
                if (bs - (oFrameWidth - window.StartX) > 0)
                {
                    oglass.Questions["Vertical Bar Daylight Opening"].CurrentFloatValue = bs -
                                                            (oFrameWidth - window.StartX);

                    oglass.Questions["Vertical Bar Daylight Opening"].CurrentFloatValue -= JoineryI.LightSpeedWidthOffset;

                }
                else if (bs - (window.StartX + window.Width - oFrameWidth - iFrameWidth) > 0)
                {
                    oglass.Questions["Vertical Bar Daylight Opening"].CurrentFloatValue = bs -
                                                            (window.StartX + window.Width - oFrameWidth - iFrameWidth);

                    oglass.Questions["Vertical Bar Daylight Opening"].CurrentFloatValue -= JoineryI.LightSpeedWidthOffset;

                }
                else
                {

                    oglass.Questions["Vertical Bar Daylight Opening"].CurrentFloatValue = oglass.Questions["Horizontal Bar Daylight Opening"].CurrentFloatValue;
                }

            }


            // The stored vertical value is turned into a clear daylight distance before comparing
            // it with MinDOHeight. For a glass-based start, the glass-to-DO offset minus the width
            // offset is subtracted; for a centre-line end, half a bar is subtracted. For example,
            // 4 - (0.5 - 0.25) - 0.5 = 3.25.
            float ODOsVert = oglass.Questions["Vertical Bar Daylight Opening"].CurrentFloatValue;

            if (start == DivisionStartPointEnum.Based_From_Glass)
            {
                ODOsVert -= (oglass.DOStartX - oglass.StartX) - JoineryI.LightSpeedWidthOffset;
            }
            if (end == DivisionType.CenterLine)
            {
                ODOsVert -= Grilleapp.BarThickness / 2;
            }


            //////////////////////////////////vertical bar check
            if (ODOsVert < MinDOHeight)
            {
                if (!setPat)
                {
                    oglass.Questions["Grille Bar Spacing"].CurrentFloatValue = oglass.Questions["Grille Bar Spacing"].CurrentFloatValue + (MinDOHeight - ODOsVert);

                    // When this is the first pane, the raised spacing is pushed to every pane in
                    // the list, including this one.
                    if (oglass.StartX == ((Glass)glass[0]).StartX & oglass.StartY == ((Glass)glass[0]).StartY)
                    {
                        foreach (Glass item in glass)
                        {
                            item.Questions["Grille Bar Spacing"].CurrentFloatValue = oglass.Questions["Grille Bar Spacing"].CurrentFloatValue;
                        }

                    }
                    oglass.Questions["Horizontal Bar Daylight Opening"].CurrentFloatValue = oglass.Questions["Horizontal Bar Daylight Opening"].CurrentFloatValue + (MinDOHeight - ODOsVert);


                }
                oglass.Questions["Vertical Bar Daylight Opening"].CurrentFloatValue = MinDOHeight;

                if (start == DivisionStartPointEnum.Based_From_Glass)
                {
                    oglass.Questions["Vertical Bar Daylight Opening"].CurrentFloatValue += (oglass.DOStartX - oglass.StartX);
                }
                if (end == DivisionType.CenterLine)
                {
                    oglass.Questions["Vertical Bar Daylight Opening"].CurrentFloatValue += Grilleapp.BarThickness / 2;
                }
            }

            // The same conversion and shortfall check are repeated for the horizontal value using
            // the Y offset and sill offset. This time the raised spacing is not pushed to the
            // other panes, and the vertical value takes the shortfall instead.
            ODOsVert = oglass.Questions["Horizontal Bar Daylight Opening"].CurrentFloatValue;
            if (start == DivisionStartPointEnum.Based_From_Glass)
            {
                ODOsVert -= (oglass.DOStartY - oglass.StartY) - JoineryI.LightSpeed_SillOffset;
            }
            if (end == DivisionType.CenterLine)
            {
                ODOsVert -= Grilleapp.BarThickness / 2;
            }
            //////////////////////////////////horizontal bar check
            if (ODOsVert < MinDOHeight)
            {
                if (!setPat)
                {
                    oglass.Questions["Grille Bar Spacing"].CurrentFloatValue = oglass.Questions["Grille Bar Spacing"].CurrentFloatValue + (MinDOHeight - ODOsVert);

                    oglass.Questions["Vertical Bar Daylight Opening"].CurrentFloatValue = oglass.Questions["Vertical Bar Daylight Opening"].CurrentFloatValue + (MinDOHeight - ODOsVert);
                }
                oglass.Questions["Horizontal Bar Daylight Opening"].CurrentFloatValue = MinDOHeight;
                if (start == DivisionStartPointEnum.Based_From_Glass)
                {
                    oglass.Questions["Horizontal Bar Daylight Opening"].CurrentFloatValue += (oglass.DOStartY - oglass.StartY);
                }
                if (end == DivisionType.CenterLine)
                {
                    oglass.Questions["Horizontal Bar Daylight Opening"].CurrentFloatValue += Grilleapp.BarThickness / 2;
                }
            }

            // Both bar questions start again from their full answer set. Every hide below then
            // trims from that set, so earlier runs do not leave answers hidden for good.
            oglass.Questions["Vertical Bars"].Answers.ShowAllAnswers();
            oglass.Questions["Horizontal Bars"].Answers.ShowAllAnswers();

            // InStr with a text compare ignores case, so "Typical Perimeter" also takes this
            // branch. Standard bar options are applied, and the bar, count and Frank questions are
            // locked. The null checks skip questions this pane does not have.
            if (Strings.InStr(oglass.Questions["Grille Division Type"].CurrentStringValue, "Typical", CompareMethod.Text) > 0)
            {
                SetStandardOptions(oglass, ref  horzoptions, ref vertoptions, true);

                oQ = oglass.Questions["Vertical Bars"];
                oQ.Visible = true;
                oQ.Locked = true;

                oQ = oglass.Questions["Horizontal Bars"];
                oQ.Visible = true;
                oQ.Locked = true;

                if (oglass.Questions["Number of Spokes"] != null)
                {
                    oglass.Questions["Number of Spokes"].Locked = true;
                    oglass.Questions["Number of Spokes"].Visible = false;
                }
                if (oglass.Questions["Number Wide"] != null)
                {
                    oglass.Questions["Number Wide"].Locked = true;
                }
                if (oglass.Questions["Number High"] != null)
                {
                    oglass.Questions["Number High"].Locked = true;
                }

                oQ = oglass.Questions["Frank Lite Size"];
                if (!Information.IsNothing(oQ))
                {
                    oQ.Locked = true;
                }

                oQ = oglass.Questions["Full Vertical Bar"];
                if (!Information.IsNothing(oQ))
                {
                    oQ.Locked = true;
                }

                oQ = oglass.Questions["Full Horizontal Bar"];
                if (!Information.IsNothing(oQ))
                {
                    oQ.Locked = true;
                }

                // The empty catch swallows any failure, such as a missing ladder count question.
                // In that case the remaining ladder lines in the block are skipped.
                try
                {
                    switch (JoineryI.PatternType)
                    {
                        case PatternTypes.Prairie:
                        case PatternTypes.DblPrairie:
                        case PatternTypes.Frank:
                            {
                                oglass.Questions["Ladder Count Head"].Visible = false;
                                oglass.Questions["Ladder Count Left"].Visible = false;
                                oglass.Questions["Ladder Count Right"].Visible = false;
                                oglass.Questions["Ladder Count Sill"].Visible = false;
                                break;
                            }
                        default:
                            {
                                oglass.Questions["Ladder Count Head"].Locked = true;
                                oglass.Questions["Ladder Count Left"].Locked = true;
                                oglass.Questions["Ladder Count Right"].Locked = true;
                                oglass.Questions["Ladder Count Sill"].Locked = true;

                                //turn the visibility on if we are calculating it
                                oglass.Questions["Ladder Count Head"].Visible = true;
                                oglass.Questions["Ladder Count Left"].Visible = true;
                                oglass.Questions["Ladder Count Right"].Visible = true;
                                oglass.Questions["Ladder Count Sill"].Visible = true;
                                break;
                            }
                    }
                    ;

                }
                catch
                {
                }


                oQ = oglass.Questions["Octagon Pattern Type"];
                if (oQ != null)
                {
                    oQ.Locked = true;
                }

                //if it is a secondary divider then lock these settings down
                //so they can not be changed...
                if (!oneOfMany)
                {
                    if (JoineryI.LockMultiDLODivisionType)
                    {
                        oglass.Questions["Grille Division Type"].Locked = true;
                    }
                }
            }
            else
            {
                // Upper-casing both sides makes the "Custom" and "None" tests case-insensitive
                // exact matches. Other values, such as "Custom Specify", change nothing here.
                curAns = Strings.UCase(oglass.Questions["Grille Division Type"].CurrentStringValue);

                if (string.Compare(curAns, Strings.UCase("Custom")) == 0)
                {
                    oglass.Questions["Vertical Bars"].Visible = true;
                    oglass.Questions["Vertical Bars"].Locked = false;
                    oglass.Questions["Horizontal Bars"].Visible = true;
                    oglass.Questions["Horizontal Bars"].Locked = false;

                    // Inside the Custom branch, if horizontal bars are None, the vertical "None"
                    // answer is hidden so at least one bar direction remains. A current vertical
                    // "None" then moves to the first visible answer.
                    if (string.Compare(oglass.Questions["Grille Division Type"].CurrentStringValue, "None") != 0
                        && string.Compare(oglass.Questions["Horizontal Bars"].CurrentStringValue, "None") == 0)
                    {
                        oglass.Questions["Vertical Bars"].Answers["None"].Visible = false;
                        if (string.Compare(oglass.Questions["Vertical Bars"].CurrentStringValue, "None") == 0)
                        {
                            foreach (Answer ansComp in oglass.Questions["Vertical Bars"].Answers)
                            {
                                if (ansComp.Visible == true)
                                {
                                    oglass.Questions["Vertical Bars"].CurrentAnswer = ansComp;
                                    break;
                                }
                            }
                        }

                    }


                    // This undoes the locks set by the Typical branch, so that a pane switched
                    // from Typical back to Custom becomes editable again.
                    if (oglass.Questions["Number of Spokes"] != null)
                    {
                        oglass.Questions["Number of Spokes"].Locked = false;
                    }

                    if (oglass.Questions["Number Wide"] != null)
                    {
                        oglass.Questions["Number Wide"].Locked = false;
                    }
                    if (oglass.Questions["Number High"] != null)
                    {
                        oglass.Questions["Number High"].Locked = false;
                    }

                    oQ = oglass.Questions["Frank Lite Size"];
                    if (!Information.IsNothing(oQ))
                    {
                        oQ.Locked = false;
                    }

                    oQ = oglass.Questions["Full Vertical Bar"];
                    if (!Information.IsNothing(oQ))
                    {
                        oQ.Locked = false;
                    }

                    oQ = oglass.Questions["Full Horizontal Bar"];
                    if (!Information.IsNothing(oQ))
                    {
                        oQ.Locked = false;
                    }

                    try
                    {
                        switch (JoineryI.PatternType)
                        {
                            case PatternTypes.Prairie:
                            case PatternTypes.DblPrairie:
                            case PatternTypes.Frank:
                                break;
                            default:
                                {
                                    oglass.Questions["Ladder Count Head"].Locked = false;
                                    oglass.Questions["Ladder Count Left"].Locked = false;
                                    oglass.Questions["Ladder Count Right"].Locked = false;
                                    oglass.Questions["Ladder Count Sill"].Locked = false;

                                    break;
                                }
                        }
                        ;

                    }
                    catch
                    {
                    }

                    oQ = oglass.Questions["Octagon Pattern Type"];
                    if (oQ != null)
                    {
                        oQ.Locked = false;
                    }
                }
                else if (string.Compare(curAns, Strings.UCase("None")) == 0)
                {
                    // A "None" division hides both bar questions and forces each one to its "None"
                    // answer.
                    oglass.Questions["Vertical Bars"].Visible = false;
                    oglass.Questions["Vertical Bars"].CurrentAnswer = oglass.Questions["Vertical Bars"].Answers["None"];
                    oglass.Questions["Horizontal Bars"].Visible = false;
                    oglass.Questions["Horizontal Bars"].CurrentAnswer = oglass.Questions["Horizontal Bars"].Answers["None"];
                }
            }


            // Both strings are captured after the division-type handling. Later changes to the bar
            // answers do not reach sVert and sHorz, which still drive the ladder, support and
            // spoke rules.
            string sVert = oglass.Questions["Vertical Bars"].CurrentStringValue;
            string sHorz = oglass.Questions["Horizontal Bars"].CurrentStringValue;


            //remove this so that we do not see it in the frank...
            try
            {
                oglass.Questions["Ladder Count"].Visible = false;
                oglass.Questions["Ladder Count Head"].Visible = false;
                oglass.Questions["Ladder Count Head"].ShowAllAnswers();
                oglass.Questions["Ladder Count Left"].Visible = false;
                oglass.Questions["Ladder Count Left"].ShowAllAnswers();
                oglass.Questions["Ladder Count Right"].Visible = false;
                oglass.Questions["Ladder Count Right"].ShowAllAnswers();
                oglass.Questions["Ladder Count Sill"].Visible = false;
                oglass.Questions["Ladder Count Sill"].ShowAllAnswers();
            }
            catch
            {
            }

            switch (JoineryI.PatternType)
            {
                // Each side's ladder count is shown when the bar answer contains the matching word
                // (case-sensitive), and its "0" answer is hidden. Sill doubles as the centre
                // horizontal count and Left as the centre vertical count, with the display name
                // switched. "Top & Bottom" shows Head and Sill.
                case PatternTypes.Ladder:
                    {
                        try
                        {
                            oglass.Questions["Ladder Count"].Visible = false;
                            if (Strings.InStr(sHorz, "Top", CompareMethod.Binary) > 0)
                            {
                                oQ = oglass.Questions["Ladder Count Head"];
                                if (!Information.IsNothing(oQ))
                                {
                                    oQ.Visible = true;
                                    oQ.Answers["0"].Visible = false;
                                }
                            }
                            // The single | evaluates both InStr calls; the result is the same as
                            // with ||.
                            if (Strings.InStr(sHorz, "Bottom", CompareMethod.Binary) > 0 | Strings.InStr(sHorz, "Center", CompareMethod.Binary) > 0)
                            {
                                oQ = oglass.Questions["Ladder Count Sill"];
                                if (!Information.IsNothing(oQ))
                                {
                                    oQ.Visible = true;
                                    oQ.Answers["0"].Visible = false;
                                    oQ.DisplayName = oQ.BackendName;
                                    if (Strings.InStr(sHorz, "Center", CompareMethod.Binary) > 0)
                                    {
                                        oQ.DisplayName = "Center Horizontal Bar Count";
                                    }
                                }
                            }
                            if (Strings.InStr(sVert, "Left", CompareMethod.Binary) > 0 | Strings.InStr(sVert, "Center", CompareMethod.Binary) > 0)
                            {
                                oQ = oglass.Questions["Ladder Count Left"];
                                if (!Information.IsNothing(oQ))
                                {
                                    oQ.Visible = true;
                                    oQ.Answers["0"].Visible = false;
                                    oQ.DisplayName = oQ.BackendName;

                                    if (Strings.InStr(sVert, "Center", CompareMethod.Binary) > 0)
                                    {
                                        oQ.DisplayName = "Center Vertical Bar Count";
                                    }
                                }
                            }

                            if (Strings.InStr(sVert, "Right", CompareMethod.Binary) > 0)
                            {
                                oQ = oglass.Questions["Ladder Count Right"];
                                if (!Information.IsNothing(oQ))
                                {
                                    oQ.Visible = true;
                                    oQ.Answers["0"].Visible = false;
                                }
                            }


                            // For three-daylight shapes, Left and Right are locked and copied from
                            // Head's answer with the same BackendName when one exists. For the CDL
                            // hinge shape, only the side chosen by window facing is copied. For
                            // other facings oqQ2 stays null, so nothing is changed.
                            switch (oglass.GlassShape)
                            {
                                case WindowTypes.Rect_3_Daylight_1_CTL_Curve_2_Sill:
                                case WindowTypes.Rect_3_Daylights:
                                case WindowTypes.Rect_3_Dayights_CTL_Curve_2_Sill_Swing:
                                    {
                                        oQ = oglass.Questions["Ladder Count Head"];
                                        if (!Information.IsNothing(oQ))
                                        {
                                            oqQ2 = oglass.Questions["Ladder Count Left"];
                                            if (!Information.IsNothing(oqQ2))
                                            {
                                                oqQ2.Locked = true;
                                                if (!Information.IsNothing(oqQ2.Answers[oQ.CurrentAnswer.BackendName]))
                                                {
                                                    oqQ2.CurrentAnswer = oqQ2.Answers[oQ.CurrentAnswer.BackendName];
                                                }
                                            }

                                            oqQ2 = oglass.Questions["Ladder Count Right"];
                                            if (!Information.IsNothing(oqQ2))
                                            {
                                                oqQ2.Locked = true;
                                                if (!Information.IsNothing(oqQ2.Answers[oQ.CurrentAnswer.BackendName]))
                                                {
                                                    oqQ2.CurrentAnswer = oqQ2.Answers[oQ.CurrentAnswer.BackendName];
                                                }
                                            }
                                        }
                                        break;
                                    }
                                case WindowTypes.Rect_3_Daylight_1_CDL_Curve_2_Hinge:
                                    {
                                        oQ = oglass.Questions["Ladder Count Head"];
                                        if (!Information.IsNothing(oQ))
                                        {
                                            switch (window.Facing)
                                            {
                                                case FacingTypes.Facing_Right: oqQ2 = oglass.Questions["Ladder Count Left"]; break;
                                                case FacingTypes.Facing_Left: oqQ2 = oglass.Questions["Ladder Count Right"]; break;
                                            }

                                            if (!Information.IsNothing(oqQ2))
                                            {
                                                oqQ2.Locked = true;
                                                if (!Information.IsNothing(oqQ2.Answers[oQ.CurrentAnswer.BackendName]))
                                                {
                                                    oqQ2.CurrentAnswer = oqQ2.Answers[oQ.CurrentAnswer.BackendName];
                                                }
                                            }
                                        }
                                        break;
                                    }
                            }
                            
                        }
                        catch
                        {
                        }

                        break;

                    }
                // Prairie and Frank fix the ladder count at 1 and DblPrairie at 2. The value is
                // then copied to all four side counts, so DblPrairie gives 2 on each side.
                case PatternTypes.Prairie:
                case PatternTypes.DblPrairie:
                case PatternTypes.Frank:
                    {
                        try
                        {
                            switch (JoineryI.PatternType)
                            {
                                case PatternTypes.Prairie:
                                case PatternTypes.Frank:
                                    {
                                        oglass.Questions["Ladder Count"].CurrentFloatValue = 1;
                                        break;
                                    }
                                case PatternTypes.DblPrairie:
                                    {
                                        oglass.Questions["Ladder Count"].CurrentFloatValue = 2;
                                        break;
                                    }
                            }
                            ;


                            oglass.Questions["Ladder Count Head"].CurrentFloatValue = oglass.Questions["Ladder Count"].CurrentFloatValue;
                            oglass.Questions["Ladder Count Left"].CurrentFloatValue = oglass.Questions["Ladder Count"].CurrentFloatValue;
                            oglass.Questions["Ladder Count Right"].CurrentFloatValue = oglass.Questions["Ladder Count"].CurrentFloatValue;
                            oglass.Questions["Ladder Count Sill"].CurrentFloatValue = oglass.Questions["Ladder Count"].CurrentFloatValue;
                        }
                        catch
                        {
                        }


                        break;
                    }

            }

            if (glass.Count > 0)
                {
                // Pattern settings are read again after the ladder counts were written, so all
                // checks below use the reloaded JoineryI.
                JoineryI = GetPatternJoineryType(oglass);
            }





            //----------------------------adjust the allowed vertical and horizontal bars

            switch (oglass.GlassShape)
            {
                // These shapes lose every one-sided and two-sided vertical option, leaving only
                // answers such as Centered or None.
                case WindowTypes.Rect_2_Daylight_1_Jamb:
                case WindowTypes.Rect_2_Daylight_1_Head:
                case WindowTypes.Rect_2_Daylights:
                case WindowTypes.Rect_3_Daylight_2_Jambs:
                case WindowTypes.Rect_3_Daylight_1_Head_2_Jambs:
                case WindowTypes.Rect_3_Daylight_1_Sill_2_Jambs:
                case WindowTypes.Rect_3_Daylights:
                case WindowTypes.Shape_Rect_2_Daylight_1_Sill:
                case WindowTypes.Shape_Rect_Curve_1_Hinge_1_Sill:
                case WindowTypes.Shape_Rect_Curve_1_Hinge_1_Head:
                case WindowTypes.Shape_Rect_Curve_2_Hinge:
                case WindowTypes.Shape_Rect_Curve_2_Hinge_BackSwing:
                    oglass.Questions["Vertical Bars"].Answers["Left & Right"].Visible = false;
                    oglass.Questions["Vertical Bars"].Answers["Left Only"].Visible = false;
                    oglass.Questions["Vertical Bars"].Answers["Right Only"].Visible = false;
                    break;
                case WindowTypes.Rect_Circle_Head:
                case WindowTypes.Rect_Dome_Head:
                case WindowTypes.Arch_Round_Head_Direct_Set:
                case WindowTypes.Arch_Gothic_Head_Direct_Set:
                case WindowTypes.Shape_Triangle_Sill:
                case WindowTypes.Shape_Triangle_Sill_w_Prop_Cuts:
                    // && binds tighter than ||. Left Only is hidden for a right-facing pane, or an
                    // opposite-hand pane in a right-facing window; otherwise Right Only is hidden.
                    oglass.Questions["Vertical Bars"].Answers["Left & Right"].Visible = false;
                    if ((oglass.GlassFacing == FacingTypes.Facing_Right ||
                        oglass.GlassFacing == FacingTypes.Opposite_Hand && window.Facing == FacingTypes.Facing_Right))
                    {
                        oglass.Questions["Vertical Bars"].Answers["Left Only"].Visible = false;
                    }
                    else
                    {
                        oglass.Questions["Vertical Bars"].Answers["Right Only"].Visible = false;
                    }
                    break;
                // With a top horizontal bar on these shapes, only Left & Right or Centered remain
                // among the vertical answers.
                case WindowTypes.Rect_3_Daylight_1_CTL_Curve_2_Sill:
                case WindowTypes.Rect_3_Dayights_CTL_Curve_2_Sill_Swing:
                    if (Strings.InStr(oglass.Questions["Horizontal Bars"].CurrentStringValue, "Top", CompareMethod.Binary) > 0)
                    {
                        oglass.Questions["Vertical Bars"].Answers["Left Only"].Visible = false;
                        oglass.Questions["Vertical Bars"].Answers["Right Only"].Visible = false;
                        oglass.Questions["Vertical Bars"].Answers["None"].Visible = false;
                    }
                    break;
                case WindowTypes.Rect_3_Daylight_1_CDL_Curve_2_Hinge:
                    if (Strings.InStr(oglass.Questions["Horizontal Bars"].CurrentStringValue, "Top", CompareMethod.Binary) > 0)
                    {
                        // & binds tighter than |, giving Facing_Right or (Opposite_Hand and a
                        // right-facing window). The mirrored test hides Left Only instead.
                        if ((oglass.GlassFacing == FacingTypes.Facing_Right |
                            oglass.GlassFacing == FacingTypes.Opposite_Hand & window.Facing == FacingTypes.Facing_Right))
                        {
                            oglass.Questions["Vertical Bars"].Answers["Right Only"].Visible = false;
                            oglass.Questions["Vertical Bars"].Answers["None"].Visible = false;
                        }
                        else if ((oglass.GlassFacing == FacingTypes.Facing_Left |
                            oglass.GlassFacing == FacingTypes.Opposite_Hand & window.Facing == FacingTypes.Facing_Left))
                        {
                            oglass.Questions["Vertical Bars"].Answers["Left Only"].Visible = false;
                            oglass.Questions["Vertical Bars"].Answers["None"].Visible = false;
                        }
                    }
                    break;
            }


            // Pass 0 checks two vertical bars across the width and pass 1 checks two horizontal
            // bars across the height. Each pass loads the opening size, bar offset, minimum centre
            // distance and the "both bars" answer.
            for (int DO_HV = 0; DO_HV <= 1; DO_HV++)
            {
                bool foundOne = false;
                if (DO_HV == 0)
                {
                    if (start == DivisionStartPointEnum.Based_From_Glass)
                    {
                        openingSize = oglass.Width;
                    }
                    else
                    {
                        openingSize = oglass.DOWidth;
                    }

                    gridWidthHeight = oglass.Questions["Vertical Bar Daylight Opening"].CurrentFloatValue;

                    if (end == DivisionType.CenterLine)
                    {
                        gridWidthHeight -= Grilleapp.BarThickness / 2;
                    }

                    distanceBetween = JoineryI.MinCenterVerticalDLO;

                    oQ = oglass.Questions["Vertical Bars"];

                    oAns = oQ.Answers["Left & Right"];

                }
                else if (DO_HV == 1)
                {
                    if (start == DivisionStartPointEnum.Based_From_Glass)
                    {
                        openingSize = oglass.Height;
                    }
                    else
                    {
                        openingSize = oglass.DOHeight;
                    }

                    gridWidthHeight = oglass.Questions["Horizontal Bar Daylight Opening"].CurrentFloatValue;

                    if (end == DivisionType.CenterLine)
                    {
                        gridWidthHeight -= Grilleapp.BarThickness / 2;
                    }

                    distanceBetween = JoineryI.MinCenterHorizontalDLO;

                    oQ = oglass.Questions["Horizontal Bars"];

                    oAns = oQ.Answers["Top & Bottom"];
                }

                if (oAns.Visible)
                {
                    // Space left between the two bars is the size minus two offsets and two bar
                    // thicknesses. For width 30, offset 4 and bar 1, that is 30 - 8 - 2 = 20. If
                    // the minimum centre distance is 22, the two-bar answer is hidden.
                    openingSize = openingSize - (gridWidthHeight * 2) - (Grilleapp.BarThickness * 2);

                    // Centered starts hidden. It is shown under Always, except on the CTL sill
                    // shape with a top bar. Under Only_When_Both_are_Not it is shown only when two
                    // bars do not fit.
                    oCenterAns = oQ.Answers["Centered"];
                    oCenterAns.Visible = false;

                    if (JoineryI.CenterValid == CenterValidTypes.Always)
                    {
                        if (oglass.GlassShape == WindowTypes.Rect_3_Daylight_1_CTL_Curve_2_Sill)
                        {
                            if (Strings.InStr(oglass.Questions["Horizontal Bars"].CurrentStringValue, "Top", CompareMethod.Binary) == 0)
                            {
                                oCenterAns.Visible = true;
                            }
                        }
                        else
                        {
                            oCenterAns.Visible = true;
                        }
                    }

                    if (openingSize < distanceBetween)
                    {
                        if (JoineryI.CenterValid == CenterValidTypes.Only_When_Both_are_Not)
                        {
                            oCenterAns.Visible = true;
                        }

                        oAns.Visible = false;
                        // If the two-bar answer was current it switches to Centered, even when
                        // Centered is hidden, and a limitation is recorded. The hidden-answer pass
                        // further down then replaces a hidden current answer.
                        if (oQ.CurrentAnswer == oAns)
                        {
                            oQ.CurrentAnswer = oCenterAns;
                            AddPatternLimitation(oglass, "Both bars not valid");
                        }
                    }
                    else
                    {
                        // The corner test runs only in the horizontal pass, and only for curved
                        // segments with a radius segment.
                        if (JoineryI.HeadSillIntersectionInvalid && DO_HV == 1 && !Information.IsNothing(compsegs))
                        {

                            foreach (CompSegment compseg in compsegs)
                            {
                                if (compseg.OSRadius > 0 & !Information.IsNothing(compseg.RadSeg))
                                {
                                    RadiusSegment cs = compseg.RadSeg;

                                    switch (oglass.GlassShape)
                                    {
                                        case WindowTypes.Rect_Curve_2_Hinge_direct:
                                            {
                                                //check if we are going to cross up in the corner where we can not put a stick
                                                float cirX = cs.CenterX;
                                                float cirY = cs.CenterY;
                                                float h2 = cirX - oFrameWidth;
                                                if (Math.Pow(compseg.OSRadius - gridWidthHeight - Grilleapp.BarThickness, 2) <= Math.Pow(h2, 2))
                                                {
                                                    foundOne = true;

                                                    if (cirY <= oFrameHeight)
                                                    {
                                                        overallDimention = (float)(cirY + Math.Sqrt(Math.Pow(compseg.OSRadius - gridWidthHeight, 2) - Math.Pow(oFrameWidth + iFrameWidth - gridWidthHeight - cirX, 2)));

                                                        if (Strings.InStr(oglass.Questions["Horizontal Bars"].CurrentStringValue, "Bottom", CompareMethod.Binary) > 0)
                                                        {
                                                            if (overallDimention - Grilleapp.BarThickness < (oFrameHeight + gridWidthHeight + Grilleapp.BarThickness + Grilleapp.MinDistance))
                                                            {
                                                                wasModified = true;
                                                            }
                                                        }
                                                        else if (overallDimention < (oFrameHeight + Grilleapp.MinDistance))
                                                        {
                                                            wasDestroyed = true;
                                                        }

                                                    }
                                                }
                                                else
                                                {
                                                    // distBelow and distBottom are the half-chords of
                                                    // the circle shrunk by offset plus bar, and by
                                                    // offset alone, at h2. They are shifted to the frame
                                                    // bottom only when positive. For R 20, offset 4, bar
                                                    // 1, h2 9 and centre 0: distBelow = 12, not under 5,
                                                    // and distBottom is about 13.2, so neither flag is
                                                    // set.
                                                    float distBelow = (float)(Math.Sqrt(Math.Pow(compseg.OSRadius - gridWidthHeight - Grilleapp.BarThickness, 2) - Math.Pow(h2, 2)));

                                                    float distBottom = (float)(Math.Sqrt(Math.Pow(compseg.OSRadius - gridWidthHeight, 2) - Math.Pow(h2, 2)));


                                                    if (distBelow > 0)
                                                    {
                                                        distBelow -= oFrameHeight;
                                                        distBelow += cirY;
                                                        distBottom -= oFrameHeight;
                                                        distBottom += cirY;
                                                    }

                                                    if (distBelow < gridWidthHeight + Grilleapp.BarThickness)
                                                    {
                                                        foundOne = true;
                                                        wasModified = true;                                                       
                                                    }
                                                    else if (distBottom <= 0)
                                                    {
                                                        wasDestroyed = true;
                                                    }

                                                }
                                                break;
                                            }
                                        // For a left-facing window, h2 is measured from the inner
                                        // far edge and can be negative, hence Math.Abs. In the
                                        // first branch either outcome sets wasDestroyed without
                                        // setting foundOne. In the second, both flags may be set.
                                        case WindowTypes.Rect_Curve_2_Hinge_direct_BackSwing:
                                            {
                                                float cirX = cs.CenterX;
                                                float cirY = cs.CenterY;

                                                float h2 = cirX - oFrameWidth;

                                                if (window.Facing == FacingTypes.Facing_Left)
                                                {
                                                    h2 = cirX - (oFrameWidth + iFrameWidth);
                                                }

                                                if (Math.Abs(compseg.OSRadius - gridWidthHeight - Grilleapp.BarThickness) <= Math.Abs(h2))
                                                {
                                                    if (cirY <= oFrameHeight)
                                                    {
                                                        overallDimention = (float)(cirY + Math.Sqrt(Math.Pow(compseg.OSRadius - gridWidthHeight, 2) - Math.Pow(oFrameWidth + iFrameWidth - gridWidthHeight - cirX, 2)));
                                                        if (Strings.InStr(oglass.Questions["Horizontal Bars"].CurrentStringValue, "Bottom", CompareMethod.Binary) > 0)
                                                        {
                                                            if (overallDimention < (oFrameHeight + gridWidthHeight + Grilleapp.BarThickness + Grilleapp.MinDistance))
                                                            {
                                                                wasDestroyed = true;
                                                            }
                                                        }
                                                        else if (overallDimention < (oFrameHeight + Grilleapp.MinDistance))
                                                        {
                                                            wasDestroyed = true;
                                                        }
                                                    }
                                                }
                                                else
                                                {
                                                    overallDimention = (float)(Math.Sqrt(Math.Pow(compseg.OSRadius - gridWidthHeight - Grilleapp.BarThickness, 2) - Math.Pow(h2, 2)));

                                                    if (overallDimention > 0)
                                                    {
                                                        overallDimention -= oFrameHeight;
                                                        overallDimention += cirY;
                                                    }

                                                    if (overallDimention < gridWidthHeight + Grilleapp.BarThickness)
                                                    {
                                                        foundOne = true;
                                                        wasModified = true;

                                                    }
                                                    if (overallDimention <= 0)
                                                    {
                                                        wasDestroyed = true;
                                                    }

                                                }
                                                break;
                                            }
                                    }

                                    // Both flags live outside the loops, so once set they stay set
                                    // for the remaining segments. Because & binds tighter than |,
                                    // the plain direct shape always hides both one-sided vertical
                                    // answers. wasModified hides Top & Bottom and Bottom Only.
                                    if (wasDestroyed)
                                    {
                                        oglass.Questions["Vertical Bars"].Answers["Left & Right"].Visible = false;
                                        if (oglass.GlassShape == WindowTypes.Rect_Curve_2_Hinge_direct | oglass.GlassShape == WindowTypes.Rect_Curve_2_Hinge_direct_BackSwing & (oglass.GlassFacing == FacingTypes.Facing_Right | window.Facing == FacingTypes.Facing_Right))
                                        {
                                            oglass.Questions["Vertical Bars"].Answers["Left Only"].Visible = false;
                                        }

                                        if (oglass.GlassShape == WindowTypes.Rect_Curve_2_Hinge_direct | oglass.GlassShape == WindowTypes.Rect_Curve_2_Hinge_direct_BackSwing & (oglass.GlassFacing == FacingTypes.Facing_Left | window.Facing == FacingTypes.Facing_Left))
                                        {
                                            oglass.Questions["Vertical Bars"].Answers["Right Only"].Visible = false;
                                        }
                                    }
                                    else if (wasModified)
                                    {
                                        oAns.Visible = false;
                                        oglass.Questions["Horizontal Bars"].Answers["Bottom Only"].Visible = false;
                                    }
                                }
                            }
                        }

                        // foundOne resets each pass. With no flagged corner, the two-bar answer is
                        // shown again. Under Only_When_Both_are_Not, Centered is hidden again, and
                        // a current Centered that is now hidden moves to the two-bar answer.
                        if (!foundOne)
                        {
                            if (JoineryI.CenterValid == CenterValidTypes.Only_When_Both_are_Not)
                            {
                                oCenterAns.Visible = false;

                            }

                            oAns.Visible = true;
                            if (!oCenterAns.Visible && oQ.CurrentAnswer == oCenterAns)
                            {
                                oQ.CurrentAnswer = oAns;
                            }
                        }
                    }
                }

                // oAns is cleared here, so the octagon step at the end starts from null and only
                // picks an answer when a standard setting matches.
                oQ = null;
                oAns = null;
            }


            // && binds tighter than |, so Typical is hidden when Typical Perimeter is visible with
            // Top & Bottom hidden, or whenever Left & Right is hidden. A current Typical then
            // moves every pane to Typical Perimeter and reapplies its standard options.
            oQ = oglass.Questions["Grille Division Type"];
            //it is already visible
            oQ.Answers["Typical"].Visible = true;

            //If the diamond designated - hide show grille type
            if (oQ.Answers["Typical Perimeter"].Visible && !oglass.Questions["Horizontal Bars"].Answers["Top & Bottom"].Visible | !oglass.Questions["Vertical Bars"].Answers["Left & Right"].Visible)
            {
                //don't let us show the typical if the diamond is there...
                oQ.Answers["Typical"].Visible = false;
                if (string.Compare(oQ.CurrentStringValue, "Typical") == 0)
                {
                    foreach (Glass g in glass)
                    {
                        g.Questions["Grille Division Type"].CurrentAnswer = g.Questions["Grille Division Type"].Answers["Typical Perimeter"];
                        SetStandardOptions(g, ref  horzoptions, ref vertoptions, true);
                    }
                }
            }

            // Horizontal Centered is kept only on the two Frank arch shapes. Even there it needs
            // Top & Bottom visible, or both Top Only and Bottom Only visible.
            if (!(oglass.GlassShape == WindowTypes.Arch_Frank_Design_w_sidelights | oglass.GlassShape == WindowTypes.Arch_Frank_Design))
            {
                oglass.Questions["Horizontal Bars"].Answers["Centered"].Visible = false;
            }
            else if ((!oglass.Questions["Horizontal Bars"].Answers["Top Only"].Visible | !oglass.Questions["Horizontal Bars"].Answers["Bottom Only"].Visible) & !oglass.Questions["Horizontal Bars"].Answers["Top & Bottom"].Visible)
            {
                oglass.Questions["Horizontal Bars"].Answers["Centered"].Visible = false;
            }

            // Vertical Centered is kept only when Left & Right is visible, or both Left Only and
            // Right Only are visible, on any shape.
            if ((!oglass.Questions["Vertical Bars"].Answers["Left Only"].Visible | !oglass.Questions["Vertical Bars"].Answers["Right Only"].Visible) & !oglass.Questions["Vertical Bars"].Answers["Left & Right"].Visible)
            {
                oglass.Questions["Vertical Bars"].Answers["Centered"].Visible = false;
            }

            // Last shape-specific trims of the horizontal answers, applied after the two-bar
            // checks so these shapes keep these limits.
            switch (oglass.GlassShape)
            {
                case WindowTypes.Rect_3_Daylight_1_CTL_Curve_2_Sill:
                case WindowTypes.Rect_3_Dayights_CTL_Curve_2_Sill_Swing:
                    if (Strings.InStr(oglass.Questions["Horizontal Bars"].CurrentStringValue, "Top", CompareMethod.Binary) > 0)
                    {
                        oglass.Questions["Horizontal Bars"].Answers["Bottom Only"].Visible = false;
                        oglass.Questions["Horizontal Bars"].Answers["None"].Visible = false;
                    }
                    break;
                case WindowTypes.Rect_3_Daylight_2_Jambs:
                case WindowTypes.Rect_3_Daylight_1_Sill_2_Jambs:

                    oglass.Questions["Horizontal Bars"].Answers["Top & Bottom"].Visible = false;
                    oglass.Questions["Horizontal Bars"].Answers["Bottom Only"].Visible = false;
                    oglass.Questions["Horizontal Bars"].Answers["None"].Visible = false;
                    break;
                case WindowTypes.Parallelor:
                    oQ = oglass.Questions["Horizontal Bars"];
                    if (oQ != null)
                    {
                        oQ.Answers["Top Only"].Visible = false;
                        oQ.Answers["Bottom Only"].Visible = false;
                    }
                    break;
            }


            // A current answer that is now hidden, matched by StringValue, moves to the first
            // visible answer other than Centered. If no such answer exists, the current answer
            // stays.
            for (int HV = 0; HV <= 1; HV++)
            {
                if (HV == 0)
                {
                    oQ = oglass.Questions["Vertical Bars"];
                }
                else
                {
                    oQ = oglass.Questions["Horizontal Bars"];
                }

                foreach (Answer ans in oQ.Answers)
                {
                    if (string.Compare(ans.StringValue, oQ.CurrentStringValue) == 0 && ans.Visible == false)
                    {
                        foreach (Answer ansVisible in oQ.Answers)
                        {
                            if (ansVisible.Visible && string.Compare(ansVisible.BackendName, "Centered") != 0)
                            {
                                oQ.CurrentAnswer = ansVisible;
                                break;
                            }

                        }
                    }
                }
            }

            //=========================

            oQ = oglass.Questions["Number Wide"];
            if (!Information.IsNothing(oQ))
            {
                oQ.DisplayName = "Number of Support Bars Wide";
                oQ.Visible = false;
                if (JoineryI.SupportBarsValid == SupportBarsValid.MidBarSupport | JoineryI.SupportBarsValid == SupportBarsValid.StubSupports | JoineryI.SupportBarsValid == SupportBarsValid.FullSupports | JoineryI.SupportBarsValid == SupportBarsValid.OptionalSupports)
                {
                    if (oglass.Questions["Vertical Bars"] != null && oglass.Questions["Vertical Bars"].CurrentAnswer != null && string.Compare(oglass.Questions["Vertical Bars"].CurrentAnswerBackendName, "Centered") == 0)
                    {
                        oQ.CurrentAnswer = oQ.Answers["0"];
                    }
                    else
                    {
                        switch (JoineryI.SupportBarPurpose)
                        {
                            case SupportBarOrientations.AllComponents:
                            case SupportBarOrientations.Headonly:
                            case SupportBarOrientations.SillOnly:
                            case SupportBarOrientations.HorizontalComponentsOnly:
                            case SupportBarOrientations.SillAndSides:
                                {
                                    oQ.Visible = true;
                                    switch (JoineryI.SupportBarsValid)
                                    {
                                        case SupportBarsValid.None:
                                        case SupportBarsValid.StubSupports:
                                        case SupportBarsValid.OptionalSupports:
                                        case SupportBarsValid.MidBarSupport:
                                            {
                                                gw = oglass.DOWidth;

                                                // The cap is one less than GetMaxNum for the
                                                // daylight width and minimum distance.
                                                MaxNum = GetMaxNum(gw, Grilleapp.MinDistance) - 1;

                                                //set max for bays
                                                switch (oglass.GlassShape)
                                                {
                                                    case WindowTypes.Rect_3_Daylights:
                                                    case WindowTypes.Rect_3_Dayights_CTL_Curve_2_Sill_Swing:
                                                        // On these bay shapes, a horizontal answer without
                                                        // "bottom" (case-insensitive) sets the cap to 0.
                                                        if (Strings.InStr(sHorz, "bottom", CompareMethod.Text) == 0)
                                                        {
                                                            MaxNum = 0;
                                                        }
                                                        break;
                                                }
                                                // Each answer is visible only if its value is at or
                                                // below the cap, so a cap of 2 shows 0, 1 and 2.
                                                foreach (Answer ans in oQ.Answers)
                                                {
                                                    ans.Visible = false;
                                                    if (ans.FloatValue <= MaxNum)
                                                    {
                                                        ans.Visible = true;
                                                    }
                                                }
                                                break;
                                            }
                                        default:
                                            {
                                                oQ.HideAllAnswers();
                                                oQ.Answers["0"].Visible = true;
                                                oQ.Answers["1"].Visible = true;
                                                break;
                                            }
                                    }
                                    ;
                                    break;
                                }
                        }
                        ;
                    }
                }
                // Frank patterns that allow extra vertical bars show the question under its
                // backend name and skip validation of the current answer.
                if (JoineryI.PatternType == PatternTypes.Frank && JoineryI.FrankSettings.AllowExtraVerticalBars)
                {
                    oQ.DisplayName = oQ.BackendName;
                    oQ.Visible = true;
                }
                else
                {
                    ValidateCurrentAnswer(oQ);
                }
            }


            // Number High follows Number Wide. It is shown when the vertical answer contains Left
            // or Right. The cap then comes from the daylight height, and any answer within it also
            // makes the question visible, whatever the Left/Right test gave.
            oQ = oglass.Questions["Number High"];
            if (Information.IsNothing(oQ) == false)
            {
                oQ.DisplayName = "Number of Support Bars High";
                oQ.Visible = false;

                if (JoineryI.SupportBarsValid == SupportBarsValid.MidBarSupport | JoineryI.SupportBarsValid == SupportBarsValid.StubSupports | JoineryI.SupportBarsValid == SupportBarsValid.FullSupports | JoineryI.SupportBarsValid == SupportBarsValid.OptionalSupports)
                {
                    if (oglass.Questions["Horizontal Bars"] != null && oglass.Questions["Horizontal Bars"].CurrentAnswer != null && string.Compare(oglass.Questions["Horizontal Bars"].CurrentAnswerBackendName, "Centered") == 0)
                    {
                        oQ.CurrentAnswer = oQ.Answers["0"];
                    }
                    else
                    {
                        switch (JoineryI.SupportBarPurpose)
                        {
                            case SupportBarOrientations.AllComponents:
                            case SupportBarOrientations.VerticalComponentsOnly:
                            case SupportBarOrientations.SillAndSides:
                                {
                                    switch (oglass.GlassShape)
                                    {
                                        case WindowTypes.Arch_Frank_Design_w_sidelights:
                                        case WindowTypes.Rect_Dome_Head:
                                        case WindowTypes.Rect_3_Daylight_1_CDL_Curve_2_Hinge:
                                        case WindowTypes.Rect_Curve_2_Hinge_direct:
                                        case WindowTypes.Rect_Curve_2_Hinge_direct_BackSwing:
                                        case WindowTypes.Arch_Round_Head_Direct_Set:
                                        case WindowTypes.Arch_Gothic_Head_Direct_Set:
                                        case WindowTypes.Rect_2_Daylight_1_Sill:

                                            if (!Information.IsNothing(oglass.Questions["Vertical Bars"]))
                                            {
                                                if (Strings.InStr(oglass.Questions["Vertical Bars"].CurrentStringValue, "Left", CompareMethod.Binary) > 0 | Strings.InStr(oglass.Questions["Vertical Bars"].CurrentStringValue, "Right", CompareMethod.Binary) > 0)
                                                {
                                                    oQ.Visible = true;
                                                }
                                            }

                                            break;
                                        default:
                                            if (Information.IsNothing(oglass.Questions["Vertical Bars"]) == false && Strings.InStr(oglass.Questions["Vertical Bars"].CurrentStringValue, "Left", CompareMethod.Binary) > 0 | Strings.InStr(oglass.Questions["Vertical Bars"].CurrentStringValue, "Right", CompareMethod.Binary) > 0)
                                            {
                                                oQ.Visible = true;
                                            }

                                            break;
                                    }


                                    if (JoineryI.SupportBarsValid != SupportBarsValid.None)
                                    {
                                        gw = oglass.DOHeight;
                                        MaxNum = GetMaxNum(gw, Grilleapp.MinDistance) - 1;

                                        foreach (Answer ans in oQ.Answers)
                                        {
                                            ans.Visible = false;
                                            if (ans.FloatValue <= MaxNum)
                                            {
                                                oQ.Visible = true;
                                                ans.Visible = true;
                                            }
                                        }
                                    }
                                    break;
                                }
                        }
                        ;
                    }
                }

                ValidateCurrentAnswer(oQ);
            }

            // Spokes are hidden and set to 0 unless the shape is listed and the horizontal answer
            // has Top. Draw1Spoke selects 1 without showing the question. Otherwise the question
            // is shown with a cap of 8 or 3 by shape. Optional supports with Full Supports
            // selected cap it at 0.
            if (oglass.Questions["Number of Spokes"] != null)
            {
                oglass.Questions["Number of Spokes"].Visible = false;

                if (JoineryI.SpokeOptions == SpokeOptionsEnum.NA)
                {
                    oglass.Questions["Number of Spokes"].CurrentAnswer = oglass.Questions["Number of Spokes"].Answers["0"];
                }
                else
                {
                    switch (oglass.GlassShape)
                    {
                        case WindowTypes.Rect_2_Daylight_1_Head:
                        case WindowTypes.Rect_Dome_Head:
                        case WindowTypes.Rect_3_Daylight_1_CTL_Curve_2_Sill:
                        case WindowTypes.Rect_3_Daylight_1_CDL_Curve_2_Hinge:
                        case WindowTypes.Rect_Curve_2_Hinge_direct:
                        case WindowTypes.Rect_Curve_2_Hinge_direct_BackSwing:
                        case WindowTypes.Rect_2_Daylights:
                        case WindowTypes.Arch_Round_Head_Direct_Set:
                        case WindowTypes.Rect_3_Daylight_2_Jambs:
                        case WindowTypes.Rect_3_Daylight_1_Sill_2_Jambs:
                            {
                                if (Strings.InStr(oglass.Questions["Horizontal Bars"].CurrentStringValue, "Top", CompareMethod.Binary) > 0)
                                {
                                    if (JoineryI.SpokeOptions == SpokeOptionsEnum.Draw1Spoke)
                                    {
                                        oglass.Questions["Number of Spokes"].CurrentAnswer = oglass.Questions["Number of Spokes"].Answers["1"];
                                    }
                                    else
                                    {
                                        oglass.Questions["Number of Spokes"].Visible = true;
                                        switch (oglass.GlassShape)
                                        {
                                            case WindowTypes.Rect_2_Daylight_1_Head:
                                            case WindowTypes.Rect_3_Daylight_1_CTL_Curve_2_Sill:
                                            case WindowTypes.Rect_Curve_2_Hinge_direct:
                                            case WindowTypes.Rect_2_Daylights:
                                            case WindowTypes.Rect_3_Daylight_2_Jambs:
                                            case WindowTypes.Rect_3_Daylight_1_Head_2_Jambs:
                                            case WindowTypes.Rect_3_Daylight_2_Heads:
                                            case WindowTypes.Rect_3_Daylight_1_Sill_2_Jambs:
                                            case WindowTypes.Rect_3_Daylights:
                                            case WindowTypes.Rect_3_Dayights_CTL_Curve_2_Sill_Swing:
                                                iSpokeCount = 8;
                                                break;

                                            default:
                                                iSpokeCount = 3;
                                                break;
                                        }

                                        if (JoineryI.SupportBarsValid == SupportBarsValid.OptionalSupports && !Information.IsNothing(oglass.Questions["Support Bars"]) && oglass.Questions["Support Bars"].Visible && string.Compare(oglass.Questions["Support Bars"].CurrentAnswer.BackendName, "Full Supports") == 0)
                                        {
                                            iSpokeCount = 0;
                                        }

                                        //control the overall size of the fanlite...
                                        foreach (Answer ans in oglass.Questions["Number of Spokes"].Answers)
                                        {
                                            // Answers above the cap are hidden. On the two jamb
                                            // shapes only 4, 6 and 8 stay, so a cap of 8 shows 4,
                                            // 6 and 8 but hides 2.
                                            if (ans.FloatValue <= iSpokeCount)
                                            {
                                                ans.Visible = true;
                                                switch (oglass.GlassShape)
                                                {
                                                    case WindowTypes.Rect_3_Daylight_2_Jambs:
                                                    case WindowTypes.Rect_3_Daylight_1_Sill_2_Jambs:
                                                        if (ans.FloatValue != 4 && ans.FloatValue != 6 && ans.FloatValue != 8)
                                                        {
                                                            ans.Visible = false;
                                                        }

                                                        break;

                                                }
                                            }
                                            else
                                            {
                                                ans.Visible = false;
                                            }
                                        }

                                        // Company maximums run after the shape cap, and validation
                                        // comes last so the current answer is checked against the
                                        // final set.
                                        GetCompanyMaximums(oglass);
                                        ValidateCurrentAnswer(oglass.Questions["Number of Spokes"]);
                                    }
                                }
                                break;
                            }
                        default:
                            {
                                oglass.Questions["Number of Spokes"].CurrentAnswer = oglass.Questions["Number of Spokes"].Answers["0"];
                                break;
                            }
                    }
                    ;
                }
            }

            // Here the window type is tested, not the glass shape. For the curved three-daylight
            // types, Support Bars shows unless the division is exactly Typical. Other types need a
            // non-Typical division and a support bar count above zero; a Typical division leaves
            // it unchanged.
            if (JoineryI.SupportBarsValid == SupportBarsValid.OptionalSupports)
            {
                oQ = oglass.Questions["Support Bars"];

                if (!Information.IsNothing(oQ))
                {
                    switch (window.WindowType)
                    {
                        case WindowTypes.Rect_3_Daylight_1_CTL_Curve_2_Sill:
                        case WindowTypes.Rect_3_Daylight_1_CDL_Curve_2_Hinge:
                        case WindowTypes.Rect_3_Dayights_CTL_Curve_2_Sill_Swing:
                            if (string.Compare(oglass.Questions["Grille Division Type"].CurrentAnswer.StringValue,"Typical") != 0)
                            {
                                oQ.Locked = false;
                                oQ.Visible = true;
                                oQ.ShowAllAnswers();
                            }
                            else
                            {
                                oQ.Locked = true;
                                oQ.Visible = false;
                            }
                            break;
                        default:
                            if (string.Compare(oglass.Questions["Grille Division Type"].CurrentAnswer.StringValue, "Typical") != 0)
                            {
                                if (oglass.Questions["Number Wide"].CurrentFloatValue > 0 | oglass.Questions["Number High"].CurrentFloatValue > 0)
                                {
                                    oQ.Locked = false;
                                    oQ.Visible = true;
                                    oQ.ShowAllAnswers();
                                }
                                else
                                {
                                    oQ.Locked = true;
                                    oQ.Visible = false;
                                }
                            }
                            break;
                    }
                }
            }

            // The Frank options are hidden by default. Full Horizontal Bar shows for Frank except
            // LitePattern12.
            oQ = oglass.Questions["Full Horizontal Bar"];
            if (!Information.IsNothing(oQ))
            {
                oQ.Visible = false;

                if (JoineryI.PatternType == PatternTypes.Frank && JoineryI.FrankSettings.StandardFrankType != FLWType.LitePattern12)
                {
                    oQ.Visible = true;
                }
            }

            oQ = oglass.Questions["Full Vertical Bar"];
            if (!Information.IsNothing(oQ))
            {
                oQ.Visible = false;

                // LitePattern14 forces Full Vertical Bar to Yes and keeps it hidden. Other Frank
                // types except LitePattern12 show it.
                if (JoineryI.PatternType == PatternTypes.Frank)
                {
                    if (JoineryI.FrankSettings.StandardFrankType == FLWType.LitePattern14)
                    {
                        oQ.CurrentAnswer = oQ.Answers["Yes"];
                    }
                    else if (JoineryI.FrankSettings.StandardFrankType != FLWType.LitePattern12)
                    {
                        oQ.Visible = true;
                    }
                }
            }

            oQ = oglass.Questions["Frank Lite Size"];
            if (!Information.IsNothing(oQ))
            {
                oQ.Visible = false;

                if (JoineryI.PatternType == PatternTypes.Frank && JoineryI.FrankSettings.StandardFrankType != FLWType.LitePattern12 && JoineryI.FrankSettings.FrankSizeVisible)
                {
                    oQ.Visible = true;
                }
            }

            oqLyteSize = oglass.Questions["Frank Lite Style"];
            if (!Information.IsNothing(oqLyteSize))
            {
                oqLyteSize.Visible = false;

                if (JoineryI.PatternType == PatternTypes.Frank && JoineryI.FrankSettings.ShowFrankType)
                {
                    oqLyteSize.Visible = true;
                }
            }

            // A Frank pattern with a division narrows the vertical bars to Left & Right among the
            // named answers and locks them. Horizontal bars keep Top & Bottom, and also Top Only
            // for the Custom type. Only the Custom type leaves the horizontal bars unlocked.
            if (JoineryI.PatternType == PatternTypes.Frank && string.Compare(oglass.Questions["Grille Division Type"].CurrentStringValue, "None") != 0)
            {
                oQ = oglass.Questions["Vertical Bars"];
                if (!Information.IsNothing(oQ))
                {
                    oQ.Answers["Left Only"].Visible = false;
                    oQ.Answers["Right Only"].Visible = false;
                    oQ.Answers["Centered"].Visible = false;
                    oQ.Answers["None"].Visible = false;

                    oQ.Locked = true;
                }

                oQ = oglass.Questions["Horizontal Bars"];
                if (!Information.IsNothing(oQ))
                {
                    if (JoineryI.FrankSettings.StandardFrankType != FLWType.Custom)
                    {
                        oQ.Answers["Top Only"].Visible = false;
                    }

                    oQ.Answers["Bottom Only"].Visible = false;
                    oQ.Answers["Centered"].Visible = false;
                    oQ.Answers["None"].Visible = false;
                }

                if (JoineryI.FrankSettings.StandardFrankType != FLWType.Custom)
                {
                    oQ.Locked = true;
                }
            }

            // Octagon answers start hidden. Normal and bars-only are always offered. Angled Bars
            // Cut Down needs positive, equal ladder counts on all four sides: 2,2,2,2 qualifies,
            // 2,2,3,3 does not.
            oQ = oglass.Questions["Octagon Pattern Type"];
            if (oQ != null)
            {
                oQ.Visible = false;

                //need to hide them all and make the available ones visible...
                oQ.HideAllAnswers();

                foreach (Answer ans in oQ.Answers)
                {
                    switch (ans.BackendName)
                    {
                        case "Normal":
                            {
                                ans.Visible = true;
                                break;
                            }
                        case "Vertical and Horizontal Bars Only":
                            {
                                ans.Visible = true;
                                break;
                            }
                        case "Angled Bars Cut Down":
                            {

                                GetLadderCount(oglass, ref laddsegs);

                                if (laddsegs.Head > 0 && laddsegs.Sill > 0
                                    && laddsegs.RightSide > 0 && laddsegs.LeftSide > 0
                                    && laddsegs.Head == laddsegs.Sill
                                    && laddsegs.LeftSide == laddsegs.RightSide
                                    && laddsegs.Head == laddsegs.LeftSide)
                                {
                                    ans.Visible = true;

                                }

                                break;
                            }
                    }
                }

                // When octagon settings are allowed, the question is shown only on Parallelor
                // shapes. Otherwise it stays hidden and the standard setting's answer is selected.
                // Any other standard value leaves oAns null and the current answer unchanged.
                if (JoineryI.AllowOctagonSettings)
                {
                    switch (oglass.GlassShape)
                    {
                        case WindowTypes.Parallelor:
                            {
                                oQ.Visible = true;
                                break;
                            }
                    }
                }
                else
                {
                    //show the standard one
                    switch (JoineryI.StandardOctagonSetting)
                    {
                        case OctagonPatternTypes.Normal:
                            {
                                oAns = oQ.Answers["Normal"];
                                break;
                            }
                        case OctagonPatternTypes.VerticalHorizontalBarsOnly:
                            {
                                oAns = oQ.Answers["Vertical and Horizontal Bars Only"];
                                break;
                            }
                        case OctagonPatternTypes.AngledBarsCutDown:
                            {
                                
                                oAns = oQ.Answers["Angled Bars Cut Down"];
                                break;
                            }
                    }

                    //if we have an answer then select it...
                    if (oAns != null)
                    {
                        oQ.CurrentAnswer = oAns;
                    }
                }
            }


            // Both helpers run after all answers are settled. setPat tells SetDOSizeVisibility
            // whether the daylight-opening sizes were derived in this method.
            SetBringThroughVisibility(oglass, JoineryI.AllDOsSame);
            SetDOSizeVisibility(setPat);

            //Hide all questions and set the ones that need to be shown based on the first
            if (allourDOsAreSame)
            {
                Glass aglass = null;
                aglass = (Glass)glass[0];
                Dictionary<string, bool> vis = new Dictionary<string, bool>();

                // counter is reused as a descending index that stops at 1, so the first pane is
                // never hidden by this loop.
                for (counter = (glass.Count - 1); counter >= 1; counter--)
                {
                    Glass otherGlass = (Glass)glass[counter];

                    foreach (Question question in otherGlass.Questions)
                    {
                        if (!vis.ContainsKey(question.BackendName))
                        {
                            vis[question.BackendName] = question.Visible;
                        }

                        vis[question.BackendName] = (vis[question.BackendName] || question.Visible);


                        question.Visible = false;
                    }
                }

                foreach (Question q in aglass.Questions)
                {
                    if (vis.ContainsKey(q.BackendName))
                    {
                        q.Visible = (vis[q.BackendName] || q.Visible);
                    }

                }
            }

            //shows the answers based on the last settings
            SetAnswerVisibility(oglass);
            ValidateCurrentAnswers(oglass);
        }
    }
}
