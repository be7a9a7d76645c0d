/*
 * Builds the dimension lines of a window drawing: the tip-to-tip overall width and height lines,
 * the label text on each line, the default dimension settings and colour hooks, the spacing of
 * stacked lines into rows, and the duplicate filter applied when lines are queued.
 * DrawTipToTipDimensionLines first decides whether a tip-to-tip line applies at all. It then
 * fetches side offsets through LibraryObject and measures window extents. Text comes from
 * GetTipToTipDimensionLineText, which calls ConvertDistanceForDisplay, and each line is queued
 * through AddDrawDimension. The AddDrawDimension overloads drop zero-length lines and any line
 * already present in a master list. SetDimensionLineCoordinates takes a list of queued lines and
 * rewrites their LineCoordindate, TextOffset and guide lengths so that lines which do not overlap
 * share a row and rows sit one gap apart.
 */
using System;
using System.Collections.Generic;
using WeltaRia;

using System.Drawing;
using System.Linq;
using TormeVex;
using ZALDETIA.DataAccess.BusinessObjects;

namespace WeltaRia.PKLibrary
{
    public partial class NonCS_DrawingLogic : VSAPKLibrary
    {
        #region Draw Tip to Tip dimension lines

        /// <summary>
        /// Appends width lines to WidthDetailLines and height lines to HeightDetailLines, checking
        /// for duplicates against ExistingHorizontalLines and ExistingVerticalLines. The early
        /// returns leave every list untouched.
        /// </summary>
        protected virtual void DrawTipToTipDimensionLines(AVSAWrapping SourceWrap, DrawingSection SectionToDraw, DimensionDrawingSettings DrawingSettings, List<DrawDimensionClass> WidthDetailLines, List<DrawDimensionClass> HeightDetailLines, List<DrawDimensionClass> ExistingVerticalLines, List<DrawDimensionClass> ExistingHorizontalLines)
        {
            #region Check if we need to draw this one at all..
            DimensionDrawingDetail DrawDetails = DrawingSettings.TipToTipDetails;

            if (!DrawDetails.Draw)
                return;

            if (!DrawDetails.ShowWidth && !DrawDetails.ShowHeight)
                return;

            // Only a wrap with exactly one windowset continues. Because of this, the corner-unit
            // search and the foreach over WindowSets below run over windowset 0 alone.
            if (SourceWrap.WindowSets.Count != 1)
                return;

            if (SourceWrap.WindowSets[0].Shape != WindowTypes.Rectangle)
                return;

            if (SourceWrap.WindowSets[0].HasAlignedWithMulls())
                return;

            if (SourceWrap.WindowSets[0].ProductConfiguration == ProductConfigurations.Bay)
                return;

            if (SourceWrap.WindowSets[0].ProductConfiguration == ProductConfigurations.ComplexUnit)
                return;

            // The type is read from the first windowset's dimensions. An RCO type is demoted to
            // None when that windowset's dimension workflow is None, and the demoted value then
            // goes through the Rough Opening fallback below.
            TipToTipTypes TipToTipMeasurementType = SharedLibrary.GetTipToTipType(SourceWrap.WindowSets[0].Dimensions);
            if (DimensionWorkflowSettingsTS.GetSettings(SourceWrap.WindowSets[0]).CurrentWorkFlow == DimensionWorkflowSettingsTS.WorkflowTypes.None && TipToTipMeasurementType == TipToTipTypes.RCO)
            {
                TipToTipMeasurementType = TipToTipTypes.None;
            }

            // The only type a None can become is RoughOpening. That happens when some visible
            // answer of the "TipToTip Measurement Type" question maps to RoughOpening; otherwise
            // the method draws nothing.
            if (TipToTipMeasurementType == TipToTipTypes.None)
            {
                //If "Visual" option for "RO" is available then use it. Two options available means there are two sets of dimensions. Currently the only way to retrieve the actual overall sizes is 
                //via RO...
                bool ROQuestionAvailable = false;

                foreach (Answer loopoption in SourceWrap.WindowSets[0].Dimensions["TipToTip Measurement Type"].Answers)
                {
                    if (loopoption.Visible && SharedLibrary.GetTipToTipType(loopoption.BackendName) == TipToTipTypes.RoughOpening)
                    {
                        ROQuestionAvailable = true;
                        break;
                    }
                }

                if (ROQuestionAvailable)
                {
                    TipToTipMeasurementType = TipToTipTypes.RoughOpening;
                }
                else
                {
                    return;
                }
            }
            #endregion

            // The offsets come from a function looked up by class and function name through
            // LibraryObject. The result is cast directly, so that function must return an
            // OffsetSettings for both the width and height branches below.
            OffsetSettings TipToTipOffsets = (OffsetSettings)LibraryObject.RunPKLibraryClassFunction(215, "WindowDimensionLogic", "GetTipToTipOffsets", new object[] { SourceWrap.WindowSets[0], TipToTipMeasurementType });

            bool HasCornerUnitInside = false;

            if (DrawingSettings.TipToTipDetails.ShowWidth)
            {
                int CornerUnitOverallIndex = 0;

                // Finds the first windowset configured as a corner unit. CornerUnitOverallIndex
                // later selects the windowset whose mitered frame offset is added to both corner
                // lines.
                for (int i = 0; i <= SourceWrap.WindowSets.Count - 1; i++)
                {
                    AWindowset TempWindowSet = SourceWrap.WindowSets[i];

                    if (TempWindowSet.ProductConfiguration == ProductConfigurations.CornerUnit)
                    {
                        CornerUnitOverallIndex = i;

                        HasCornerUnitInside = true;
                        break;
                    }
                }

                // Non-corner path. The line runs from the smallest window StartX to the largest
                // EndX, widened by the offsets. For example, windows 0–36 and 36–72 with offsets
                // of 1.5 give a line from -1.5 to 73.5, labelled with an Overall Frame Width of 72
                // plus 3, so 75.
                if (!HasCornerUnitInside)
                {
                    Dimension CheckForOverall = SourceWrap.WindowSets[0].Dimensions["Overall Frame Width"];

                    if (CheckForOverall != null)
                    {
                        if (CheckForOverall.Value > 0)
                        {
                            double LeftSideOffset = TipToTipOffsets.LeftSideOffset;
                            double RightSideOffset = TipToTipOffsets.RightSideOffset;

                            // When both offsets are zero no tip-to-tip width line is drawn.
                            if (LeftSideOffset != 0 || RightSideOffset != 0)
                            {
                                // These seeds mean an empty window list leaves Start greater than
                                // End, so the check below skips drawing.
                                double StartPointForTipToTipLine = Double.MaxValue;
                                double EndPointForTipToTipLine = Double.MinValue;

                                foreach (AWindow LoopWindow in SourceWrap.WindowSets[0].Windows)
                                {
                                    StartPointForTipToTipLine = Math.Min(StartPointForTipToTipLine, LoopWindow.StartX);
                                    EndPointForTipToTipLine = Math.Max(EndPointForTipToTipLine, LoopWindow.EndX);
                                }

                                if (StartPointForTipToTipLine < EndPointForTipToTipLine)
                                {
                                    StartPointForTipToTipLine -= LeftSideOffset;
                                    EndPointForTipToTipLine += RightSideOffset;

                                    // Checked again after applying the offsets, because negative
                                    // offsets can make the start pass the end. float.MaxValue as
                                    // the line coordinate sorts this line after every other row in
                                    // SetDimensionLineCoordinates.
                                    if (StartPointForTipToTipLine < EndPointForTipToTipLine)
                                    {
                                        //There is MO and RO measurement of this. RO has Visual option.
                                        //when we come here Tip To Tip type is changed to RO if it can be measured...
                                            AddDrawDimension(ExistingHorizontalLines, WidthDetailLines, Convert.ToSingle(StartPointForTipToTipLine), Convert.ToSingle(EndPointForTipToTipLine), float.MaxValue, GetTipToTipDimensionLineText((float)(CheckForOverall.Value + LeftSideOffset + RightSideOffset), TipToTipMeasurementType, DrawingSettings), DrawDetails.FontSize, DrawDetails.FontFamily, DrawDetails.Color);
                                    }
                                }
                            }
                        }
                    }
                }
                else
                {
                    //Differing overall frame width! This is a corner unit consisting of two units, at at least one side is mitered: Create two overall frame width lines..
                    Dictionary<float, CornerUnitOverallDimensionLineDetails> AllLines = new Dictionary<float, CornerUnitOverallDimensionLineDetails>();

                    // The side name is declared outside both loops, so it carries over from window
                    // to window and from windowset to windowset. It changes only when a
                    // corner-unit window's "Corner Unit Location" answer differs from it.
                    string CurrentOveralLineSide = "Side 1";

                    // MiteredCut is 1 until the first "Angled Mull" is met in the mull list and 2
                    // from then on. It is also never reset between windowsets.
                    int MiteredCut = 1;

                    foreach (AWindowset CornerUnitParts in SourceWrap.WindowSets)
                    {
                        // Each windowset gets fresh side totals, which are merged by StartY
                        // afterwards.
                        CornerUnitOverallDimensionLineDetails ThisCornerOverallLines = new CornerUnitOverallDimensionLineDetails();

                        foreach (AWindow PartsLoop in CornerUnitParts.Windows)
                        {
                            if (PartsLoop.ProductConfiguration == ProductConfigurations.CornerUnit)
                            {
                                Dimension WhichSide = PartsLoop.Dimensions["Corner Unit Location"];

                                if (WhichSide != null && WhichSide.CurrentAnswer != null && WhichSide.CurrentAnswerBackendName != CurrentOveralLineSide )
                                { 
                                    CurrentOveralLineSide = WhichSide.CurrentAnswerBackendName;
                                }
                            }

                            // A window contributes to Side 1 or Side 2 according to the current
                            // side name. Any other answer name adds nothing to either side.
                            switch (CurrentOveralLineSide)
                            {
                                case "Side 1":

                                    if (PartsLoop.StartX < ThisCornerOverallLines.Side1StartX)
                                    {
                                        ThisCornerOverallLines.Side1StartX = PartsLoop.StartX;
                                    }
                                    ThisCornerOverallLines.Side1Width += PartsLoop.Width;

                                    break;

                                case "Side 2":

                                    if (PartsLoop.EndX > ThisCornerOverallLines.Side2EndX)
                                    {
                                        ThisCornerOverallLines.Side2EndX = PartsLoop.EndX;
                                    }
                                    ThisCornerOverallLines.Side2Width += PartsLoop.Width;

                                    break;
                            }
                        }

                        // Mulls are always read from SourceWrap.WindowSets[0], whatever
                        // CornerUnitParts is. Mulls before the first angled mull widen Side 1 and
                        // those after it widen Side 2. The angled mull's own width is added to
                        // neither side.
                        foreach (Mull TempMull in SourceWrap.WindowSets[0].mulls)
                        {
                            ExtensibleMullQuestion MullType = TempMull.Questions["Mull Angle Type"];

                            if (MullType != null && MullType.CurrentAnswerBackendName == "Angled Mull")
                            {
                                MiteredCut = 2;
                            }
                            else if (MiteredCut == 1)
                            {
                                ThisCornerOverallLines.Side1Width += TempMull.Width;
                            }
                            else
                            {
                                ThisCornerOverallLines.Side2Width += TempMull.Width;
                            }
                        }

                        // Windowsets that start at the same Y are combined into one entry through
                        // Merge, so each row of the drawing yields one pair of lines.
                        if (AllLines.ContainsKey(CornerUnitParts.StartY))
                        {
                            AllLines[CornerUnitParts.StartY].Merge(ThisCornerOverallLines);
                        }
                        else
                        {
                            AllLines.Add(CornerUnitParts.StartY, ThisCornerOverallLines);
                        }
                    }

                    //if this part of the unit is Mitered then come up with a number for the most part for the cut edge including the frame at the cut edge...
                    float MiteredOffset = GetMiteredCornerOverallFrameOffset(SourceWrap.WindowSets[CornerUnitOverallIndex]);

                    //This is <> 0 only when 1) user showing "BOW" dims 2) user setting to hatch frame at that side 3) the selected value (for either of the above two settings) is "With Breakline and Frame"

                    double LeftSideOffset = TipToTipOffsets.LeftSideOffset;
                    // The same left and right offsets as the non-corner path are applied, to the
                    // outer edge of each side.
                    double RightSideOffset = TipToTipOffsets.RightSideOffset;

                    string DimensionText = "";

                    // Each row draws two lines. Side 1 runs from Side1StartX minus the left offset
                    // to Side1StartX plus Side1Width plus MiteredOffset. For example, StartX 0,
                    // width 50, left offset 1 and mitered offset 2 give a line from -1 to 52
                    // labelled 53. Side 2 mirrors this from Side2EndX. The line coordinate 10000 -
                    // StartY puts a row with a higher StartY earlier in the sort: 40 gives 9960,
                    // which comes before 10000 for StartY 0.
                    foreach (var DrawingKey in AllLines)
                    {
                        DimensionText = GetTipToTipDimensionLineText((float)(DrawingKey.Value.Side1Width + LeftSideOffset + MiteredOffset), TipToTipMeasurementType, DrawingSettings);

                        AddDrawDimension(ExistingHorizontalLines, WidthDetailLines, Convert.ToSingle(DrawingKey.Value.Side1StartX - LeftSideOffset), DrawingKey.Value.Side1StartX + DrawingKey.Value.Side1Width + MiteredOffset, 10000f - DrawingKey.Key, DimensionText, DrawDetails.FontSize, DrawDetails.FontFamily, DrawDetails.Color);

                        DimensionText = GetTipToTipDimensionLineText((float)(DrawingKey.Value.Side2Width + RightSideOffset + MiteredOffset), TipToTipMeasurementType, DrawingSettings);

                        AddDrawDimension(ExistingHorizontalLines, WidthDetailLines,  DrawingKey.Value.Side2EndX - DrawingKey.Value.Side2Width - MiteredOffset,  Convert.ToSingle(DrawingKey.Value.Side2EndX + RightSideOffset), 10000f - DrawingKey.Key, DimensionText, DrawDetails.FontSize, DrawDetails.FontFamily, DrawDetails.Color);

                    }
                }
            }

            // Height uses the same approach along Y, with bottom and top offsets, and is never
            // split for corner units.
            if (DrawingSettings.TipToTipDetails.ShowHeight)
            {
                Dimension CheckForOverall = SourceWrap.WindowSets[0].Dimensions["Overall Frame Height"];
                if (CheckForOverall != null)
                {
                    if (CheckForOverall.Value > 0)
                    {
                        double BottomOffset = TipToTipOffsets.BottomOffset;
                        double TopOffset = TipToTipOffsets.TopOffset;
                        
                        if (BottomOffset != 0 || TopOffset != 0)
                        {
                            double StartPointForTipToTipLine = Double.MaxValue;
                            double EndPointForTipToTipLine = Double.MinValue;

                            foreach (AWindow LoopWindow in SourceWrap.WindowSets[0].Windows)
                            {
                                StartPointForTipToTipLine = Math.Min(StartPointForTipToTipLine, LoopWindow.StartY);
                                EndPointForTipToTipLine = Math.Max(EndPointForTipToTipLine, LoopWindow.EndY);
                            }

                            if (StartPointForTipToTipLine < EndPointForTipToTipLine)
                            {
                                StartPointForTipToTipLine -= BottomOffset;
                                EndPointForTipToTipLine += TopOffset;

                                if (StartPointForTipToTipLine < EndPointForTipToTipLine)
                                {
                                    AddDrawDimension(ExistingVerticalLines, HeightDetailLines, Convert.ToSingle(StartPointForTipToTipLine), Convert.ToSingle(EndPointForTipToTipLine), float.MaxValue, GetTipToTipDimensionLineText((float)(CheckForOverall.Value + BottomOffset + TopOffset), TipToTipMeasurementType, DrawingSettings), DrawDetails.FontSize, DrawDetails.FontFamily, DrawDetails.Color);
                                }
                            }
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Forwards to the function of the same name through LibraryObject and converts its result
        /// to float.
        /// </summary>
        public virtual float GetMiteredCornerOverallFrameOffset(AWindowset CornerUnit)
        {
            return Convert.ToSingle(LibraryObject.RunPKLibraryClassFunction(215, "WindowDimensionLogic", "GetMiteredCornerOverallFrameOffset", new object[] { CornerUnit }));
        }

#pragma warning disable CS0809
        /// <summary>
        /// Looks the parameter up in the StandardPKLibraryMessages translation table.
        /// </summary>
        [Obsolete("New function DataAccess.GetStandardPKMessageTranslation should be used instead")]
        public virtual string GetStandardPkIlbraryStringsMessage(string param)
        {
            return DataAccess.TranslateMessage(param, TranslationTables.StandardPKLibraryMessages);
        }

        /// <summary>
        /// Prefixes the converted value with a translated label for the measurement type, each
        /// given as a message number and default text. RCO, FO and any type not listed get no
        /// label. For example, RoughOpening with 75 yields the RO label, " - ", and then the
        /// display text for 75.
        /// </summary>
        public virtual string GetTipToTipDimensionLineText(float Value, TipToTipTypes MeasurementType, DimensionDrawingSettings DrawingSettings)
        {
            string DimLineText = string.Empty;

            switch (MeasurementType)
            {
                case TipToTipTypes.RCO:
                    break;

                case TipToTipTypes.FO:
                    break;

                case TipToTipTypes.BrickMould:
                    DimLineText = DataAccess.GetStandardPKMessageTranslation(2001, "BM");
                    break;

                case TipToTipTypes.Glass:
                    DimLineText = DataAccess.GetStandardPKMessageTranslation(2002,"Glass");
                    break;

                case TipToTipTypes.IJ:
                    DimLineText = DataAccess.GetStandardPKMessageTranslation(2003, "Inside Jamb");
                    break;

                case TipToTipTypes.MO:
                    DimLineText = DataAccess.GetStandardPKMessageTranslation(2004, "MO");
                    break;

                case TipToTipTypes.RoughOpening:
                    DimLineText = DataAccess.GetStandardPKMessageTranslation(2005, "RO");
                    break;
            }

            // The separator is added only when there is a label, so unlabelled types show the bare
            // value.
            if (!string.IsNullOrEmpty(DimLineText))
            {
                DimLineText += " - ";
            }

            return DimLineText + ConvertDistanceForDisplay(Value, DrawingSettings);

        }

        #region Methods allowing overriding of the shared dimension drawing settings and color


        /// <summary>
        /// Builds fresh settings on every call. When the first windowset uses the new bay/bow
        /// logic, individual and overall width lines are switched off ahead of the question/answer
        /// update. The Count check keeps an empty wrap from indexing WindowSets[0].
        /// </summary>
        protected virtual DimensionDrawingSettings GetDimensionDrawingSettings(AVSAWrapping SourceWrap, DrawingSection SectionToDraw)
        {
            //Get the default dimension settings based on the questions/answers
            DimensionDrawingSettings NewSettings = new DimensionDrawingSettings();

            if (SourceWrap.WindowSets.Count > 0 && UseNewBayBowDimensionLineLogic(SourceWrap.WindowSets[0].ProductConfiguration))
            {
                NewSettings.IndividualDetails.ShowWidth = false;
                NewSettings.OverallDetails.ShowWidth = false;
            }

            NewSettings.UpdateSettingFromQA(SourceWrap);

            //If any custom suffix it will be picked up with the overrideable function below...
            NewSettings.DefaultTextSuffix(DataAccess);


            // Sections identified as dimension detail always get DimensionDetails drawn, in blue.
            if (SectionToDraw != null && DrawMeNumberIsDimensionDetail(SectionToDraw))
            {
                NewSettings.DimensionDetails.Draw = true;
                NewSettings.DimensionDetails.Color = Color.FromName("Blue");

                // Color.FromName gives a colour whose ARGB value is 0 for a name it does not know.
                // That case falls back to the Color.Blue constant.
                if (NewSettings.DimensionDetails.Color.ToArgb() == 0)
                {
                    NewSettings.DimensionDetails.Color = Color.Blue;
                }
            }

            return NewSettings;

        }

        /// <summary>
        /// This is called for all windows regardless of whether they are highlighted or not, display and printing of BOM and the final drawing
        /// </summary>
        protected virtual Color GetColorForWindowDimension(Color DefaultColor, AWindow SourceWindow, MeasurementTypes DimensionType, DrawingSection SectionToDraw)
        {
            // Override point that can recolour one window's dimension. The base version keeps the
            // default.
            return DefaultColor;
        }


        /// <summary>
        /// Windowset counterpart of GetColorForWindowDimension, also returning the default
        /// unchanged.
        /// </summary>
        protected virtual Color GetColorForWindowsetDimension(Color DefaultColor, AWindowset SourceWindowset, MeasurementTypes DimensionType, DrawingSection SectionToDraw)
        {
            return DefaultColor;
        }

        #endregion

        #region Even spacing for drawing dimension lines
        /// <summary>
        /// Returns the coordinate of the last line, gap is added to this value to allow room for the text that should be between the dimension line and the element the measurment's 'for'. I.e. the room is for the box.
        /// </summary>
        protected float SetDimensionLineCoordinates(List<DrawDimensionClass> lines, float firstLineCoord, float gap)
        {
            // Uses a tolerance of zero when deciding whether lines overlap.
            return SetDimensionLineCoordinates(lines, firstLineCoord, gap, 0f);
        }

        /// <param name="lines">List of all lines drawn</param>
        /// <param name="firstLineCoord">Coordindate where the first dimension line should be</param>
        /// <param name="gap">Gap between the dimension lines.</param>
        /// <returns>new firstLineCoord relative to the last line</returns>
        protected float SetDimensionLineCoordinates(List<DrawDimensionClass> lines, float firstLineCoord, float gap, float tolerance)
        {
            // With no lines there is nothing to stack, and the caller's start coordinate is
            // returned unchanged.
            if (lines.Count == 0)
            {
                return firstLineCoord;
            }

            HashSet<float> outputPoints;
            float widthOffset;
            float currentDimLineCoord;
            
            // Builds an ascending list of distinct LineCoordindate values by insertion. The list
            // is scanned from its end: an equal value skips the insert, and the first smaller
            // value puts the new one after it. If there is no smaller value the new one goes to
            // index 0. Coordinates 5, 3, 5, 9 give [5], then [3,5], then unchanged, then [3,5,9].
            List<float> lineCoords = new List<float>(lines.Count);

            foreach (DrawDimensionClass curLine in lines)
            {
                int lineCoordSortIndex = 0;

                if (lineCoords.Count > 0)
                {
                    for (int i = (lineCoords.Count - 1); i >= 0; i--)
                    {
                        if (lineCoords[i] == curLine.LineCoordindate)
                        {
                            lineCoordSortIndex = -1;
                            break;
                        }

                        if (lineCoords[i] < curLine.LineCoordindate)
                        {
                            lineCoordSortIndex = i + 1;
                            break;
                        }
                    }
                }

                if (lineCoordSortIndex >= 0)
                {
                    lineCoords.Insert(lineCoordSortIndex, curLine.LineCoordindate);
                }
            }

            // One bucket per distinct coordinate. Lines are matched to buckets by exact float
            // equality, so IndexOf always finds the value inserted above.
            List<List<DrawDimensionClass>> linesToDraw = new List<List<DrawDimensionClass>>(lineCoords.Count);
            for (int i = 0; i <= lineCoords.Count - 1; i++)
            {
                linesToDraw.Add(new List<DrawDimensionClass>(lines.Count));
            }

            foreach (DrawDimensionClass lineToDraw in lines)
            {
                int outLineIndex = lineCoords.IndexOf(lineToDraw.LineCoordindate);
                linesToDraw[outLineIndex].Add(lineToDraw);
            }

            // Packs rows. A later bucket is moved into an earlier one when none of its lines
            // overlap any line already there. Moved lines then count for the checks that follow.
            // For example, rows A [0,10], B [20,30] and C [5,15] become A+B and C, because C
            // overlaps A's line.
            if (linesToDraw.Count > 1)
            {
                //For each dimension line that has dimension lines, check for overlaps. If there are none then
                //add all of the previous lines to the current list then delete the old lines.
                for (int sourceIndex = 0; sourceIndex <= linesToDraw.Count - 2; sourceIndex++)
                {
                    if (linesToDraw[sourceIndex].Count != 0)
                    {
                        for (int comparisonIndex = (sourceIndex+1); comparisonIndex <= linesToDraw.Count - 1; comparisonIndex++)
                        {
                            if (linesToDraw[comparisonIndex].Count != 0)
                            {
                                //Check all of the items to compare with the source for overlaps
                                bool hasOverlap = false;
                                foreach (DrawDimensionClass curSourceLine in linesToDraw[sourceIndex])
                                {
                                    foreach (DrawDimensionClass curComparisonLine in linesToDraw[comparisonIndex])
                                    {
                                        if (GeneralMath.RangesOverlap(curSourceLine.StartCoordinate, curSourceLine.EndCoordinate, curComparisonLine.StartCoordinate, curComparisonLine.EndCoordinate, tolerance))
                                        {
                                            hasOverlap = true;
                                            break;
                                        }
                                    }
                                    if (hasOverlap)
                                    {
                                        break;
                                    }
                                }

                                if (!hasOverlap)
                                {
                                    //move and clear all of them
                                    linesToDraw[sourceIndex].AddRange(linesToDraw[comparisonIndex]);
                                    linesToDraw[comparisonIndex].Clear();
                                }
                            }
                        }
                    }
                }
            }

            // Each non-empty bucket is placed one gap beyond the previous one, and empty buckets
            // take no space. With firstLineCoord 100, gap 20 and two rows, the rows go to 100 and
            // 120 and the method returns 140.
            currentDimLineCoord = firstLineCoord;

            widthOffset = gap * 0.25F;

            outputPoints = new HashSet<float>();

            for (int outputIndex = 0; outputIndex <= linesToDraw.Count - 1; outputIndex++)
            {
                if (linesToDraw[outputIndex].Count != 0)
                {
                    foreach (DrawDimensionClass lineToDraw in linesToDraw[outputIndex])
                    {

                        lineToDraw.LineCoordindate = currentDimLineCoord;
                        // Half the gap is left for the text between the line and what it measures.
                        lineToDraw.TextOffset = gap / 2f;

                        // Only the first line to claim an end point keeps its guide, shortened by
                        // the line coordinate minus a quarter gap. A guide of 150 on a line at 120
                        // with gap 20 becomes 150 - 115 = 35. Later lines at the same point within
                        // 0.001 get a zero guide, and start and end points share one set.
                        if (lineToDraw.StartPointGuideLength != 0)
                        {
                            if (ContainsWithinTolerance(outputPoints, lineToDraw.StartCoordinate, 0.001f))
                            {
                                lineToDraw.StartPointGuideLength = 0;
                            }
                            else
                            {
                                lineToDraw.StartPointGuideLength -= (lineToDraw.LineCoordindate - widthOffset);
                                outputPoints.Add(lineToDraw.StartCoordinate);
                            }
                        }

                        // Lines whose guide is already zero do not claim their point, so a later
                        // line with a guide can still draw one there.
                        if (lineToDraw.EndPointGuideLength != 0)
                        {
                            if (ContainsWithinTolerance(outputPoints, lineToDraw.EndCoordinate, 0.001f))
                            {
                                lineToDraw.EndPointGuideLength = 0;
                            }
                            else
                            {
                                lineToDraw.EndPointGuideLength -= (lineToDraw.LineCoordindate - widthOffset);
                                outputPoints.Add(lineToDraw.EndCoordinate); 
                            }
                        }
                    }

                    currentDimLineCoord += gap;
                }
            }   

            return currentDimLineCoord;
        }

        /// <summary>
        /// The HashSet lookup finds only exact matches, so it is followed by a linear scan with the
        /// tolerance.
        /// </summary>
        private bool ContainsWithinTolerance(HashSet<float> source, float testValue, float tolerance)
        {
            //Just checks for EqualsWithinTolerance(value, testValue) but this is testValue is usually legacy pixel pitch value of 0.001f.
            if (source.Contains(testValue))
            {
                return true;
            }
            else
            {
                foreach (float val in source)
                {
                    if (GeneralMath.EqualWithinTolerance(val, testValue, tolerance))
                    {
                        return true;
                    }
                }

                return false;
            }
        }
        #endregion

        #endregion

        #region Convert distance for display
        /// <summary>
        /// Take the incoming value (generally in inches) and convert to presented/display value considering user's selections in the Drawing Settings screen (fractional or whole numbers with rounding) 
        /// and later the selections made in the user's More >> Options menu (imperial or metric).
        /// </summary>
        protected string ConvertDistanceForDisplay(float Distance, DimensionDrawingSettings settings)
        {
            // There are three paths: the user's measurement system when settings ask for it, a
            // fraction, or a number rounded to the rounding tolerance.
            string result = string.Empty;

            if (settings.RespectUserMeasurementType)
            {
                //respecting user selection in More >> Options 
                bool ToBackend = !(DataAccess.BackendMeasurementType == DataAccess.UserMeasurementType);

                result = GeneralMath.DoFrontEndConversion(ToBackend, DataAccess.BackendMeasurementType, DataAccess.UserMeasurementType, true, settings.RoundingTolerance, Distance);
            }
            //CAI-1182 - Dimension display Type was set to ForceMetric in 6.4.1 Marketing PK 2, decimals values were not always rounded
            else if (settings.DisplayType == DimensionDisplayTypes.FractionalDisplay)
            {
                result = GeneralMath.ConvertDecimalToFraction(Distance, settings.RoundingTolerance, GeneralMath.RoundDirection.None);
            }
            else
            {
                result = SharedLibrary.MathHelpers.RoundToFraction(Distance, settings.RoundingTolerance).ToString();
            }

            // The suffix is appended only to a non-empty result.
            if (!string.IsNullOrEmpty(result) && !string.IsNullOrEmpty(settings.TextSuffix))
            {
                result += settings.TextSuffix;
            }

            return result;
        }

        #endregion

        #region Check for overlapping/duplicate lines

        /// <summary>
        /// Wraps the values in a new DrawDimensionClass with its guide lengths left at their
        /// defaults. A line whose start is not before its end, within five decimals, is discarded.
        /// </summary>
        protected void AddDrawDimension(List<DrawDimensionClass> DuplicateCheckList, List<DrawDimensionClass> AddToList, float StartCoord, float EndCoord, float LineCoord, string DisplayText, int FontSize, string FontFamily, Color Color)
        {
            if (GeneralMath.GreaterThanOrEqualWithinFiveDecimals(StartCoord, EndCoord))
                return;

            AddDrawDimension(DuplicateCheckList, AddToList, new DrawDimensionClass() { StartCoordinate = StartCoord, EndCoordinate = EndCoord, DisplayText = DisplayText, LineCoordindate = LineCoord, FontSize = FontSize, FontFamily = FontFamily, Color = Color });
        }

        /// <summary>
        /// Chooses the duplicate tolerance: 0.01 for an Imperial backend and 0.00001 otherwise.
        /// </summary>
        protected void AddDrawDimension(List<DrawDimensionClass> DuplicateCheckList, List<DrawDimensionClass> AddToList, DrawDimensionClass drawDimension)
        {
            if (GeneralMath.GreaterThanOrEqualWithinFiveDecimals(drawDimension.StartCoordinate, drawDimension.EndCoordinate))
                return;

            float equalityTolerance = 0.00001f;

            //CAI-519 currently only changes to "looser" comparer for Imperial but we may want to conform to same pitch for Metric where window dims
            //are generally more exact than Imperial inches...
            if (DataAccess.BackendMeasurementType == ManufacturerMeasurementTypes.Imperial)
            {
                equalityTolerance = 0.01f;
            }

            AddDrawDimension(DuplicateCheckList, AddToList, drawDimension, new DrawDimensionClass.EqualityComparer(equalityTolerance));
        }

        /// <summary>
        /// Every overload repeats the length check, because each one can be called directly.
        /// </summary>
        protected void AddDrawDimension(List<DrawDimensionClass> DuplicateCheckList, List<DrawDimensionClass> AddToList, DrawDimensionClass drawDimension, DrawDimensionClass.EqualityComparer comparer)
        {
            if (GeneralMath.GreaterThanOrEqualWithinFiveDecimals(drawDimension.StartCoordinate, drawDimension.EndCoordinate))
                return;

            // The line is added only when no equal line, by the comparer, is in the master list.
            // When the two lists differ it is also recorded in the master list, so later calls see
            // it. Passing one list as both adds it just once.
            if (!DuplicateCheckList.Contains(drawDimension, comparer)) //CAI-1396: Check against full master list for dupes not just what had already added for drawing
            {
                AddToList.Add(drawDimension);

                if (AddToList != DuplicateCheckList) //CAI-1396: Used to log used lines for drawing and not redraw that same line(s) in this method and again in DrawWindowDimensions
                {
                    DuplicateCheckList.Add(drawDimension);
                }
            }
        }

        /// <summary>
        /// Applies only to lines that have a start guide. Against every equal line already in the
        /// master list, both guides are copied from the new line as a pair when its start guide is
        /// longer (positive direction) or shorter (negative direction). A match stops the new line
        /// from being added to AddToList, but it is still recorded in a separate master list.
        /// </summary>
        protected void AddDrawDimensionShortestGuides(List<DrawDimensionClass> DuplicateCheckList, List<DrawDimensionClass> AddToList, DrawDimensionClass lineToAdd, DrawDimensionClass.EqualityComparer comparer, short guideDirection)
        {
            //guideDirection = 1 - we need to update the guides to use the longest guide found on each edge
            //guideDirection = -1 - we need to update the guides to use the shortest guide found on each edge
            //guideDirection = 0 - perform no guide shortening at all
           
            if (lineToAdd.StartPointGuideLength != 0)
            {
                //This method will handle updating Guide Lengths, but never "Shortening" to 0
                if (GeneralMath.GreaterThanOrEqualWithinFiveDecimals(lineToAdd.StartCoordinate, lineToAdd.EndCoordinate))
                    return;

                bool addNew = true;
                foreach (DrawDimensionClass dupCheck in DuplicateCheckList)
                {
                    if (comparer.Equals(dupCheck, lineToAdd))
                    {
                        if (guideDirection > 0)
                        {
                            //Use the longer guides
                            if (lineToAdd.StartPointGuideLength > dupCheck.StartPointGuideLength)
                            {
                                dupCheck.StartPointGuideLength = lineToAdd.StartPointGuideLength;
                                dupCheck.EndPointGuideLength = lineToAdd.EndPointGuideLength;
                            }
                        }
                        else if (guideDirection < 0)
                        {
                            //Use the shorter guides
                            if (lineToAdd.StartPointGuideLength < dupCheck.StartPointGuideLength)
                            {
                                dupCheck.StartPointGuideLength = lineToAdd.StartPointGuideLength;
                                dupCheck.EndPointGuideLength = lineToAdd.EndPointGuideLength;
                            }
                        }
                        addNew = false;
                    }
                }

                if (addNew)
                {
                    AddToList.Add(lineToAdd);
                }

                if (AddToList != DuplicateCheckList) //CAI-1396: Used to log used lines for drawing and not redraw that same line(s) in this method and again in DrawWindowDimensions
                {
                    DuplicateCheckList.Add(lineToAdd);
                }
            }
            else
            {
                //No guides to worry about in this dimension, proceed as normal...
                AddDrawDimension(DuplicateCheckList, AddToList, lineToAdd, comparer);
            }
        }

        #endregion

        /// <summary>
        /// Runs the general window dimension drawing with no section and true as its third
        /// argument.
        /// </summary>
        public void DrawStandardWindowDimensions(AVSAWrapping SourceWrap)
        {
            DrawWindowDimensionLines(SourceWrap, null, true);
        }

    }
}
