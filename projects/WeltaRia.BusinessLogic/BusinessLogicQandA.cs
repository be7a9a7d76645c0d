using TormeVex;
using WeltaRia.CommonQAManagement;
using WeltaRia.Data;
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;
using Applicator = WeltaRia.CommonQAManagement.Applicator;

namespace WeltaRia.BusinessLogic
{
    public partial class BusinessLogicQandA
    {
        /// <summary>
        /// This method returns all the left, right, bottom, and top values based off the passed in window set.
        /// All values are in the selected users measurement.
        /// </summary>
        /// <param name="WG">This is the curent AWindowGroup</param>
        /// <param name="WS">This is the curent AWindowSet to get display values for</param>
        /// <param name="LeftValue">This brings back the Left Value</param>
        /// <param name="RightValue">This brings back the Right Value</param>
        /// <param name="BottomValue">This brings back the Bottom Value</param>
        /// <param name="TopValue">This brings back the Top value</param>
        /// <param name="LockAllCoordinates">This brings back a bool determinging if all coordinates should be non-editable.</param>
        /// <param name="LockEndX">This bring back a bool determining if End X should be non-editable.</param>
        /// <param name="LockEndY">This bring back a bool determining if END Y should be non-editable.</param>
        public static void GetDrawingCoordinateValues(AWindowGroup WG, AWindowset WS, out string LeftValue, out string RightValue, out string BottomValue, out string TopValue, out bool LockAllCoordinates, out bool LockEndX, out bool LockEndY, NumericDisplayParameters NumericDisplayParameters)
        {
            // Coordinates become read-only when the group holds fewer than two window sets, so a
            // group with zero or one set never offers coordinate editing.
            LockAllCoordinates = WG.WindowSets.Count < 2;

            // Every value passes through the same front-end conversion, so the displayed left,
            // right, bottom and top use one unit and one fraction tolerance.
            LeftValue = GeneralMath.DoFrontEndConversion(NumericDisplayParameters.ConvertMeasurementValues, NumericDisplayParameters.BackendMeasurementType, NumericDisplayParameters.DisplayMeasurementType, true, NumericDisplayParameters.FractionTolerance, WS.StartX, true);
            // The end X lock starts from the all-coordinates lock and can only be tightened below,
            // never relaxed.
            LockEndX = LockAllCoordinates;

            float EndValue = WS.EndX;
            // An end value below its start is shown as the start value and its field is locked.
            // For example, StartX 10 and EndX 4 displays 10 for the right value and locks end X.
            if (EndValue < WS.StartX)
            {
                LockEndX = true; //fix for CR526
                EndValue = WS.StartX;
            }
            RightValue = GeneralMath.DoFrontEndConversion(NumericDisplayParameters.ConvertMeasurementValues, NumericDisplayParameters.BackendMeasurementType, NumericDisplayParameters.DisplayMeasurementType, true, NumericDisplayParameters.FractionTolerance, EndValue, true);

            BottomValue = GeneralMath.DoFrontEndConversion(NumericDisplayParameters.ConvertMeasurementValues, NumericDisplayParameters.BackendMeasurementType, NumericDisplayParameters.DisplayMeasurementType, true, NumericDisplayParameters.FractionTolerance, WS.StartY, true);
            // The end Y lock follows the same rule as end X: it inherits the all-coordinates lock
            // and is forced on when the end lies below the start.
            LockEndY = LockAllCoordinates;

            EndValue = WS.EndY;
            // Same clamp as the X axis: an EndY below StartY is shown as StartY and end Y is
            // locked.
            if (EndValue < WS.StartY)
            {
                LockEndY = true; //fix for CR526
                EndValue = WS.StartY;
            }
            TopValue = GeneralMath.DoFrontEndConversion(NumericDisplayParameters.ConvertMeasurementValues, NumericDisplayParameters.BackendMeasurementType, NumericDisplayParameters.DisplayMeasurementType, true, NumericDisplayParameters.FractionTolerance, EndValue, true);
        }

        /// <summary>
        /// This method gets the passed in question answer as a string and handles all translation for back-end values to freenumerics. 
        /// </summary>
        /// <param name="question">The question object to use to bring back the answer string</param>
        /// <param name="mixedAnswerLabel">The mixed answer string</param>
        /// <param name="common">True if called from a common Q & A window</param>
        /// <param name="invalidQuestionType">Out parameter if the question is an invalid question typing</param>
        /// <param name="numericDisplayParameters">Display measurement settings used when converting.</param>
        /// <returns></returns>
        public static string GetQuestionAnswerString(Question question, string mixedAnswerLabel,
            bool common, ref bool invalidQuestionType, NumericDisplayParameters numericDisplayParameters)
        {
            var answerString = string.Empty;
            switch (question.QuestionType)
            {
                case QuestionTypes.Answer:
                    // A missing answer shows the mixed label only on common screens; otherwise the
                    // result stays the empty string it started with.
                    if (question.CurrentAnswer == null)
                    {
                        if (common)
                        {
                            answerString = mixedAnswerLabel;
                        }
                    }
                    else
                    {
                        // Answer display names are converted as well, because an answer's display
                        // name can hold a measurement that has to be shown in the user's units.
                        answerString = GeneralMath.DoFrontEndConversion(numericDisplayParameters.ConvertMeasurementValues, numericDisplayParameters.BackendMeasurementType,
                            numericDisplayParameters.DisplayMeasurementType, question.UOMConversion,
                            numericDisplayParameters.FractionTolerance, question.CurrentAnswer.DisplayName);
                    }
                    break;
                case QuestionTypes.Float:
                    // On a common screen, the value -666.666 shows the mixed answer label instead
                    // of a number. This check runs before the -1 check, so the two values never
                    // fall through to the numeric conversion.
                    if (common && question.CurrentFloatValue == -666.666f)
                    {
                        answerString = mixedAnswerLabel;
                    }
                    else if (question.CurrentFloatValue == -1f)
                    {
                        answerString = string.Empty;
                    }
                    else
                    {
                        answerString = GeneralMath.DoFrontEndConversion(numericDisplayParameters.ConvertMeasurementValues, numericDisplayParameters.BackendMeasurementType,
                            numericDisplayParameters.DisplayMeasurementType, question.UOMConversion,
                            numericDisplayParameters.FractionTolerance, question.CurrentFloatValue);
                    }
                    break;
                case QuestionTypes.IntegerType:
                    if (question.CurrentAnswer == null)
                    {
                        if (common)
                        {
                            answerString = mixedAnswerLabel;
                        }
                        else
                        {
                            answerString = "";
                        }
                    }
                    else
                    {
                        // Integer answers are shown as stored, without unit conversion.
                        answerString = question.CurrentAnswer.DisplayName;
                    }
                    break;                
                case QuestionTypes.Memo:
                    answerString = question.CurrentStringValue;
                    break;
                default:
                    // Unsupported question types set the flag through the ref parameter and return
                    // an empty string. The flag is only ever set to true here and never cleared,
                    // so a caller can pass the same flag through several calls.
                    invalidQuestionType = true;
                    answerString = string.Empty;
                    break;
            }
            return answerString;
        }

        /// <summary>
        /// This method gets the passed in dimension answer as a string and handles all translation for back-end values to freenumerics. 
        /// </summary>
        /// <param name="dimension">The dimension object to use to bring back the answer string</param>
        /// <param name="mixedAnswerLabel">The mixed answer string</param>
        /// <param name="common">True if called from a common Q & A window</param>
        /// <param name="invalidQuestionType">Out parameter if the question is an invalid question typing</param>
        /// <param name="numericDisplayParameters">Display measurement settings used when converting.</param>
        /// <returns></returns>
        public static string GetDimensionAnswerString(Dimension dimension, string mixedAnswerLabel, bool common, ref bool invalidQuestionType, NumericDisplayParameters numericDisplayParameters)
        {
            var answerString = string.Empty;
            switch (dimension.QuestionType)
            {
                case QuestionTypes.Answer:
                    // A missing answer on a dimension returns an empty string explicitly when the
                    // screen is not common.
                    if (dimension.CurrentAnswer == null)
                    {
                        if (common)
                        {
                            answerString = mixedAnswerLabel;
                        }
                        else
                        {
                            answerString = string.Empty;
                        }
                    }
                    else
                    {
                        answerString = GeneralMath.DoFrontEndConversion(numericDisplayParameters.ConvertMeasurementValues, numericDisplayParameters.BackendMeasurementType,
                            numericDisplayParameters.DisplayMeasurementType, dimension.ConvertUOM, numericDisplayParameters.FractionTolerance,
                            dimension.CurrentAnswer.DisplayName);
                    }
                    break;
                case QuestionTypes.Float:
                    // As with questions, -666.666 on a common screen shows the mixed label, and
                    // this test comes before the blank test.
                    if (common && dimension.Value == -666.666f)
                    {
                        answerString = mixedAnswerLabel;
                    }
                    else if (dimension.Value == -1f || float.IsNaN(dimension.Value))
                    {
                        answerString = string.Empty;
                    }
                    else
                    {
                        answerString = GeneralMath.DoFrontEndConversion(numericDisplayParameters.ConvertMeasurementValues, numericDisplayParameters.BackendMeasurementType,
                            numericDisplayParameters.DisplayMeasurementType, dimension.ConvertUOM, numericDisplayParameters.FractionTolerance,
                            dimension.Value);
                    }
                    break;
                default:
                    // Dimensions support only Answer and Float types. Any other type sets the
                    // invalid flag and returns an empty string.
                    invalidQuestionType = true;
                    answerString = string.Empty;
                    break;
            }
            return answerString;
        }

        /// <summary>
        /// This method gets and returns the available Tip to Tip measurement types based upon the passed in Windowgroup and 
        /// Windowset.
        /// </summary>
        /// <param name="oWG">The current AWindowGroup</param>
        /// <param name="oWS">The current AWindowSet</param>
        /// <returns>Returns the available tip to tip types.</returns>
        private static IEnumerable<TipToTipTypes> GetAvailableMeasurementEntryTypes(AWindowGroup oWG, AWindowset oWS)
        {
            // Always visible
            yield return TipToTipTypes.TransomHeight;

            // Each flag is read from the window set when one is given and from the window group
            // otherwise. A null set therefore means group-level visibility. The order of these
            // checks fixes the order of the entries in the list.
            if (oWS != null ? oWS.TipToTipCustom1Visible : oWG.TipToTipCustom1Visible)
            {
                yield return TipToTipTypes.CustomTipToTip1;
            }
            if (oWS != null ? oWS.TipToTipCustom2Visible : oWG.TipToTipCustom2Visible)
            {
                yield return TipToTipTypes.CustomTipToTip2;
            }
            if (oWS != null ? oWS.TipToTipMasonryVisible : oWG.TipToTipMasonryVisible)
            {
                yield return TipToTipTypes.TipToTipMasonry;
            }
            if (oWS != null ? oWS.TipToTipROVisible : oWG.TipToTipROVisible)
            {
                yield return TipToTipTypes.TipToTipRO;
            }
            if (oWS != null ? oWS.TipToTipBrickMouldVisible : oWG.TipToTipBrickMouldVisible)
            {
                yield return TipToTipTypes.TipToTipBrickMould;
            }
            if (oWS != null ? oWS.TipToTipSashOpeningVisible : oWG.TipToTipSashOpeningVisible)
            {
                yield return TipToTipTypes.TipToTipSashOpening;
            }
            if (oWS != null ? oWS.TipToTipGlassVisible : oWG.TipToTipGlassVisible)
            {
                yield return TipToTipTypes.TipToTipGlass;
            }
            if (oWS != null ? oWS.TipToTipInsideJambVisible : oWG.TipToTipInsideJambVisible)
            {
                yield return TipToTipTypes.TipToTipInsideJamb;
            }
            if (oWS != null ? oWS.TipToTipScreenVisible : oWG.TipToTipScreenVisible)
            {
                yield return TipToTipTypes.TipToTipScreen;
            }
            if (oWS != null ? oWS.TipToTipGrilleVisible : oWG.TipToTipGrilleVisible)
            {
                yield return TipToTipTypes.TipToTipGrille;
            }
            if (oWS != null ? oWS.TipToTipUpperSashOnlyVisible : oWG.TipToTipUpperSashOnlyVisible)
            {
                yield return TipToTipTypes.TipToTipUpperSashOnly;
            }
            if (oWS != null ? oWS.TipToTipLowerSashOnlyVisible : oWG.TipToTipLowerSashOnlyVisible)
            {
                yield return TipToTipTypes.TipToTipLowerSashOnly;
            }
            if (oWS != null ? oWS.TipToTipCallSizeVisible : oWG.TipToTipCallSizeVisible)
            {
                yield return TipToTipTypes.TipToTipCallSize;
            }
        }

        /// <summary>
        /// This method gets and returns a display name of the available Tip to Tip measurements based upon hte passed in Windowgroup, 
        /// Windowset and list of TipToTipTypesWrapper objects.
        /// </summary>
        /// <param name="oWG">The current AWindowGroup</param>
        /// <param name="oWS">The current AWindowSet</param>
        /// <param name="oWrapperList">This is a List used to convert TipToTipTypes to strings.</param>
        /// <returns>Returns a list of display names for the available tip to tips.</returns>
        public static IEnumerable<string> GetAvailableMeasurementEntryTypesDisplayNames(AWindowGroup oWG, AWindowset oWS, TipToTipTypesWrapperList oWrapperList)
        {
            // Names come out in the same order as the types, so an index into this sequence lines
            // up with an index into the type sequence.
            foreach (var availableEntryType in GetAvailableMeasurementEntryTypes(oWG, oWS))
            {
                yield return oWrapperList.GetName(availableEntryType);
            }
        }

        /// <summary>
        /// This method returns tip to tip dimension ID from tip to tip dimension dictionary based on index the sent in value.
        /// </summary>
        /// <param name="index">Index value to use to get the dimension ID</param>
        /// <returns>Returns a Guid</returns>
        public static Guid GetMyDimensionID(int index, Dictionary<int, Guid> tipToTipDimensionIDs)
        {
            Guid myID = Guid.Empty;
            // A missing index gets a new Guid that is stored in the dictionary, so later calls
            // with the same index return the same ID. The dictionary passed in is therefore
            // changed by this call.
            if (tipToTipDimensionIDs.ContainsKey(index))
            {
                myID = tipToTipDimensionIDs[index];
            }
            else
            {
                myID = Guid.NewGuid();
                tipToTipDimensionIDs[index] = myID;
            }
            return myID;
        }

        /// <summary>
        /// This method returns a dimension object based off the backend name.
        /// </summary>
        /// <param name="windowgroup">The current AWindowGroup</param>
        /// <param name="BackendName">Backend name to retrieve the dimension.</param>
        /// <returns>Returns a Dimension object</returns>
        public static Dimension GetDimension(AWindowGroup windowgroup, string BackendName)
        {
            Dimension dimension = null;
            // The first dimension whose backend name matches is returned, or null when none
            // matches. The comparison is ordinal and case-sensitive.
            foreach (Dimension dim in windowgroup.Dimensions)
            {
                if (dim.BackendName == BackendName)
                {
                    dimension = dim;
                    break;
                }
            }

            return dimension;
        }

        /// <summary>
        /// This method returns a dimension object based off backend name and the passed in AWindowset.
        /// </summary>
        /// <param name="windowset">The current AWindowSet.</param>
        /// <param name="BackendName">The backend name to retrieve the dimension.</param>
        /// <returns>Returns a dimension object.</returns>
        public static Dimension GetDimension(AWindowset windowset, string BackendName)
        {
            Dimension dimension = null;
            // Same lookup as the group overload, but over the window set's own dimensions. Returns
            // null when nothing matches.
            foreach (Dimension dim in windowset.Dimensions)
            {
                if (dim.BackendName == BackendName)
                {
                    dimension = dim;
                    break;
                }
            }

            return dimension;
        }

        /// <summary>
        /// This method gets and return the current common Grille pattern based upon the passed in WindowList.
        /// </summary>
        /// <param name="windows">The Windowlist to use</param>
        /// <returns>Returns an AGrillePattern</returns>
        public static AGrillePattern GetCurrentCommonGrillePattern(WindowList windows)
        {
            AGrillePattern CommonGrillePattern = null;
            foreach (AWindow WindowLoop in windows)
            {
                // Only units of the Window sub-unit type are considered; other sub-units neither
                // confirm nor break the common pattern. When the list has no such units, the
                // result is null.
                if (WindowLoop.SubUnitType == SubUnitTypes.Window)
                {
                    // Any window without a pattern means there is no common pattern, so the result
                    // is null.
                    if (WindowLoop.Grillepattern != null)
                    {
                        // The first window's pattern is the reference. It compares equal to itself
                        // on the next line, so the loop carries on.
                        if (CommonGrillePattern == null)
                        {
                            CommonGrillePattern = WindowLoop.Grillepattern;
                        }
                        // Patterns are compared by GPI, not by reference. Several windows holding
                        // distinct pattern objects that share a GPI still count as common, and the
                        // first window's object is the one returned.
                        if (CommonGrillePattern.GPI == WindowLoop.Grillepattern.GPI)
                        {
                            continue;
                        }
                        else
                        {
                            CommonGrillePattern = null;
                            break;
                        }
                    }
                    else
                    {
                        CommonGrillePattern = null;
                        break;
                    }
                }
            }
            return CommonGrillePattern;
        }

        /// <summary>
        /// This method gets and return the current common Grille application based upon the passed in WindowList.
        /// </summary>
        /// <param name="windows">The Windowlist to use</param>
        /// <returns>Returns an AGrilleApp</returns>
        public static AGrilleApp GetCurrentCommonGrilleApp(WindowList windows)
        {
            AGrilleApp commonGrilleApp = null;
            foreach (AWindow WindowLoop in windows)
            {
                // Same rules as the common pattern: only Window sub-units count, any window
                // lacking an app gives null, and apps are compared by GAI, with the first window's
                // object returned.
                if (WindowLoop.SubUnitType == SubUnitTypes.Window)
                {
                    if (WindowLoop.Grilleapp != null)
                    {
                        if (commonGrilleApp == null)
                        {
                            commonGrilleApp = WindowLoop.Grilleapp;
                        }
                        if (commonGrilleApp.GAI == WindowLoop.Grilleapp.GAI)
                        {
                            continue;
                        }
                        else
                        {
                            commonGrilleApp = null;
                            break;
                        }
                    }
                    else
                    {
                        commonGrilleApp = null;
                        break;
                    }
                }
            }
            return commonGrilleApp;
        }

        /// <summary>
        /// This method returns a bool indicating if the two list of strings are different and need to match because the question uses a combine question id.
        /// </summary>
        /// <param name="List1">This is a list of strings to match against.</param>
        /// <param name="List2">This is a list of strings to match against.</param>
        /// <returns>Returns a bool indicating if the two list of strings are different and need to match because the question uses a combine question id.</returns>
        public static bool DifferentWindowList(List<Guid> List1, List<Guid> List2)
        {
            bool DifferentWindowList = false;
            // Two null lists count as the same, while exactly one null list counts as different.
            // An empty list and a null list are therefore different.
            if (List1 == null && List2 == null)
            {
                return false;
            }
            else if (List1 == null)
            {
                return true;
            }
            else if (List2 == null)
            {
                return true;
            }
            // The lists are compared as sets in both directions. Duplicates and order are ignored,
            // so {A, A, B} and {B, A} are the same. Each Contains call is a linear scan, so the
            // cost grows with the product of the two lengths.
            foreach (Guid id in List1)
            {
                if (!List2.Contains(id))
                {
                    DifferentWindowList = true;
                    break;
                }
            }
            // The second pass runs only when every ID in the first list was found in the second,
            // because a single miss already decides the result.
            if (!DifferentWindowList)
            {
                foreach (Guid id in List2)
                {
                    if (!List1.Contains(id))
                    {
                        DifferentWindowList = true;
                        break;
                    }
                }
            }
            return DifferentWindowList;
        }

        /// <summary>
        /// This method does a check if all units are selected and if the question can be shared between multiple units. If the question is hidden but it should not be considered, it will be considered for the "Always Display" option
        /// </summary>
        /// <param name="windowgroup">This is the current AWindowGroup.</param>
        /// <param name="windows">This is list of window backend ids.</param>
        /// <param name="oQ">This is the question to check.</param>
        /// <param name="oQG">This is question group that the question belongs to.</param>
        /// <param name="ConsiderCommonAlwaysDisplayQuestionsVisible"> True to also consider the "Always Display" option; False to just consider a question visible status.</param>
        /// <returns>Returns a bool indicating if all units are selected and if the question can be shared between multiple units.</returns>
        public static bool AllUnitsSelected(AWindowGroup windowgroup, List<Guid> windows, Question oQ, QuestionGroup oQG, bool ConsiderCommonAlwaysDisplayQuestionsVisible)
        {
            bool AllUnitsSelected = true;
            foreach (WindowAndWindowset set in windowgroup.GetWindowSetGroup(windows))
            {
                // The windows checked are the unselected ones in each window set that holds a
                // selected window. Sets with no selected window are never looked at.
                foreach (AWindow oW in set.Windowset.Windows)
                {
                    //Look at ones we don't have selected
                    if (!set.Windows.Contains(oW))
                    {
                        // A missing group or question on an unselected window does not count
                        // against the result, so a question that does not exist on an unselected
                        // unit still leaves all units counted as selected.
                        QuestionGroup tempQG = oW.QuestionGroups[oQG.BackendName];
                        if (tempQG != null)
                        {
                            Question tempQ = tempQG.Questions[oQ.BackendName];
                            if(tempQ != null)
                            {
                                // An unselected window blocks the result when its copy of the
                                // question is visible or, if the caller asks for it, when the copy
                                // is marked Always Display even though it is hidden.
                                if ((tempQ.Visible) || (ConsiderCommonAlwaysDisplayQuestionsVisible && tempQ.CommonLogicValue == CommonLogicValues.AlwaysDisplay))
                                {
                                    AllUnitsSelected = false;
                                    // This break leaves only the inner window loop; the check
                                    // below then leaves the outer set loop.
                                    break;
                                }
                            }
                        }
                    }
                }
                if (!AllUnitsSelected)
                {
                    break;
                }
            }
            return AllUnitsSelected;
        }

        /// <summary>
        /// This method does a check if all units are selected and if the question can be shared between multiple units.
        /// </summary>
        /// <param name="windowgroup">This is the current AWindowGroup.</param>
        /// <param name="windows">This is list of window backend ids.</param>
        /// <param name="oD">This is the dimesion to check.</param>
        /// <returns>Returns a bool indicating if all units are selected and if the question can be shared between multiple units.</returns>
        public static bool AllUnitsSelected(AWindowGroup windowgroup, List<Guid> windows, Dimension oD)
        {
            bool AllUnitsSelected = true;
            foreach (WindowAndWindowset set in windowgroup.GetWindowSetGroup(windows))
            {
                foreach (AWindow oW in set.Windowset.Windows)
                {
                    //Look at ones we don't have selected
                    if (!set.Windows.Contains(oW))
                    {
                        // Only the first dimension with a matching backend name on each unselected
                        // window is checked. A hidden match ends the search for that window
                        // without changing the result.
                        foreach (Dimension tempD in oW.Dimensions)
                        {
                            if (tempD.BackendName == oD.BackendName)
                            {
                                if (!tempD.Visible)
                                {
                                    break;
                                }
                                else
                                {
                                    AllUnitsSelected = false;
                                    break;
                                }
                            }
                        }
                    }
                    // Each loop level stops as soon as one visible match is found, because that
                    // single match already decides the result.
                    if (!AllUnitsSelected)
                    {
                        break;
                    }
                }
                if (!AllUnitsSelected)
                {
                    break;
                }
            }
            return AllUnitsSelected;
        }

        /// <summary>
        /// This method loads the extra fields for a question.
        /// </summary>
        /// <param name="questionInfo">Information about the question.</param>
        /// <param name="dataAccess">The data access for the application that contains the question.</param>
        /// <returns>A list of extra fields.</returns>
        public static KeyValuePair<string, string>[] LoadExtraFieldsForQuestion(QuestionInformation questionInfo, MultiBrandDataAccess dataAccess)
        {
            // Question classes that map to no extra-field type return null rather than an empty
            // array, so callers must check for null.
            QuestionExtraFieldType questionExtraFieldType = QuestionClassStatic.TranslateQuestionClassToQuestionExtraFieldType(questionInfo.QuestionClass);
            if (questionExtraFieldType == QuestionExtraFieldType.Undefined)
            {
                return null;
            }

            IAppDataAccess applicationDataAccess;
            // A brand ID that has no data access entry also returns null.
            if (!dataAccess.All.TryGetValue(questionInfo.BrandID, out applicationDataAccess))
            {
                return null;
            }

            KeyValuePair<string, string>[] extraFields;
            // Extensible mull questions look up fields by their integer question ID. All other
            // questions go through the Guid lookup below.
            if (questionInfo.ExtensibleMullQuestion != null)
            {
                extraFields = applicationDataAccess.GetQuestionExtraFields(questionInfo.ExtensibleMullQuestion.IntQuestionID, questionExtraFieldType);
            }
            else
            {
                // The question ID stays Guid.Empty when no source applies, or when the grille
                // pattern ID string is blank. The lookup below is still made with that empty ID.
                Guid questionID = Guid.Empty;
                // Grille pattern questions take their ID from the text ID returned by
                // GetTrueGrillePatternQuestionID. A non-blank string that is not a valid Guid
                // makes the Guid constructor throw FormatException.
                if (questionInfo.QuestionClass == QuestionClass.CommonGrillePatternQuestion || questionInfo.QuestionClass == QuestionClass.WindowGrillePatternQuestion)
                {
                    var grillePatternQuestionIDString = questionInfo.GetTrueGrillePatternQuestionID();
                    if (!string.IsNullOrWhiteSpace(grillePatternQuestionIDString))
                    {
                        questionID = new Guid(grillePatternQuestionIDString);
                    }
                }
                else if (questionInfo.Question != null)
                {
                    questionID = questionInfo.Question.QuestionID;
                }
                else if (questionInfo.Dimension != null)
                {
                    questionID = questionInfo.Dimension.DimensionID;
                }
                extraFields = applicationDataAccess.GetQuestionExtraFields(questionID, questionExtraFieldType);
            }

            return extraFields;
        }

        /// <summary>
        /// This method matches the passed in dimension with the given AWindow.
        /// </summary>
        /// <param name="oD">Dimension to search matching on</param>
        /// <param name="oW">Apply the matching to the unit in this window</param>
        /// <returns>Returns a bool</returns>
        private static bool MatchDimension(Dimension oD, AWindow oW)
        {
            foreach (Dimension tempD in oW.Dimensions)
            {
                // A match needs the same display name, answer display name and answer float value.
                // CurrentAnswer is dereferenced on both dimensions, so a null answer on either one
                // throws.
                if (oD.DisplayName == tempD.DisplayName && oD.CurrentAnswer.DisplayName == tempD.CurrentAnswer.DisplayName &&
                                oD.CurrentAnswer.FloatValue == tempD.CurrentAnswer.FloatValue)
                {
                    return true;
                }
            }
            return false;
        }

        /// <summary>
        /// This method matches the preset question to the passed in AWinow.
        /// </summary>
        /// <param name="oQTemp">The question to match for.</param>
        /// <param name="oW">The AWindow to match to.</param>
        /// <returns>Returns a bool</returns>
        private static bool MatchQuestion(Question oQTemp, AWindow oW)
        {
            foreach (QuestionGroup tempQG in oW.QuestionGroups)
            {
                foreach (Question tempQ in tempQG.Questions)
                {
                    // Questions are matched across all groups by display name and type, and the
                    // first match with an equal value returns true. A name match with a different
                    // value keeps searching.
                    if (oQTemp.DisplayName == tempQ.DisplayName
                                            && oQTemp.QuestionType == tempQ.QuestionType)
                    {
                        switch (oQTemp.QuestionType)
                        {
                            case QuestionTypes.Float:
                                if (oQTemp.CurrentFloatValue == tempQ.CurrentFloatValue)
                                {
                                    return true;
                                }
                                break;
                            case QuestionTypes.Memo:
                                if (oQTemp.CurrentStringValue == tempQ.CurrentStringValue)
                                {
                                    return true;
                                }
                                break;
                            case QuestionTypes.Answer:
                            case QuestionTypes.IntegerType:
                                // Answer and integer questions compare current answers by display
                                // name, and that dereference requires both answers to be non-null.
                                if (oQTemp.CurrentAnswer.DisplayName == tempQ.CurrentAnswer.DisplayName)
                                {
                                    return true;
                                }
                                break;
                        }
                    }
                }
            }
            return false;
        }

        /// <summary>
        /// This method manages the Tip to Tip dimension for changes in both the windowset and windowgroup.
        /// </summary>
        /// <param name="answer">The value to use as the new dimension.</param>
        /// <param name="dimension">The dimension to base the tip to tip dimension off of.</param>
        /// <param name="windowgroup">The current AWindowGroup.</param>
        /// <param name="tipToTipDimensions">A predefined list of tip to tip dimensions.</param>
        /// <param name="NumericDisplayParameters">AppBuilder display measurement that the dimensions are being handled in, generally when converting.</param>
        /// <returns>Returns a bool to indicate sucess.</returns>
        private static bool OnTipToTipDimensionChange(string answer, Dimension dimension, AWindowGroup windowgroup, DimensionList tipToTipDimensions,
            NumericDisplayParameters NumericDisplayParameters, AnsweredBy answeredBy)
        {
            bool answeredQuestion = false;
            // A parse failure leaves the value at -1, and any value at or below -1 means nothing
            // is applied and false is returned.
            float newDimension = -1f;
            try
            {
                newDimension =
                    CommonFunctions.ParseFreeNumeric(answer, dimension.ConvertUOM,
                        NumericDisplayParameters.ConvertMeasurementValues, NumericDisplayParameters.DisplayMeasurementType,
                        NumericDisplayParameters.BackendMeasurementType);
            }
            catch { }

            if (newDimension > -1f)
            {
                foreach (Dimension oD in windowgroup.Dimensions)
                {
                    if (oD.BackendName == dimension.BackendName)
                    {
                        // The edited dimension is placed first in dimList, and its group
                        // counterpart first in bgDims, so the two lists stay aligned index for
                        // index as the remaining tip-to-tip dimensions are added.
                        DimensionList dimList = new DimensionList();
                        dimList.Add(dimension);
                        DimensionList bgDims = new DimensionList();
                        bgDims.Add(oD);
                        //Add all other dims since the frame needs to be figured
                        foreach (Dimension tempD in tipToTipDimensions)
                        {
                            // Every other tip-to-tip dimension is added so that the frame can be
                            // worked out from the whole set. GetDimension may return null when the
                            // group has no dimension by that name, and that null is added to
                            // bgDims as well.
                            if (!dimList.Contains(tempD))
                            {
                                dimList.Add(tempD);
                                bgDims.Add(GetDimension(windowgroup, tempD.BackendName));
                            }
                        }
                        bool track = true;
                        // The tracking call decides through its out parameter whether the frame is
                        // recalculated. True is returned even when it chooses not to track.
                        windowgroup.TrackTipToTipDimensionChange(dimList, dimension, newDimension, out track);
                        if (track)
                        {
                            windowgroup.GetFrameFromTipToTip(dimList, bgDims, windowgroup.TipToTipType);
                            foreach (Dimension d in bgDims)
                            {
                                // The type of the matched group dimension decides whether the
                                // values or the answer objects are tracked, and that one choice is
                                // used for every dimension in bgDims.
                                if (oD.QuestionType == QuestionTypes.Float)
                                {
                                    windowgroup.TrackDimensionChange(d, d.Value, answeredBy);
                                }
                                else
                                {
                                    windowgroup.TrackDimensionChange(d, d.CurrentAnswer, answeredBy);
                                }

                            }
                        }
                        answeredQuestion = true;
                        break;
                    }
                }
            }
            return answeredQuestion;
        }

        /// <summary>
        /// This method manages the Tip to Tip dimension for changes from a WindowSet.
        /// </summary>
        /// <param name="answer">The value to use as the new dimension.</param>
        /// <param name="dimension">The dimension to base the tip to tip dimension off of.</param>
        /// <param name="windowgroup">The current AWindowGroup.</param>
        /// <param name="tipToTipDimensions">A predefined list of tip to tip dimensions.</param>
        /// <param name="NumericDisplayParameters">AppBuilder display measusure that the dimensions are being handled in, generally when converting.</param>
        /// <returns>Returns a bool to indicate sucess.</returns>
        private static bool OnTipToTipDimensionChange(string answer, Dimension dimension, AWindowGroup windowgroup, AWindowset windowset, DimensionList tipToTipDimensions, NumericDisplayParameters NumericDisplayParameters, AnsweredBy answeredBy)
        {
            bool answeredQuestion = false;
            float newDimension = -1f;
            try
            {
                newDimension =
                    CommonFunctions.ParseFreeNumeric(answer, dimension.ConvertUOM,
                        NumericDisplayParameters.ConvertMeasurementValues, NumericDisplayParameters.DisplayMeasurementType,
                        NumericDisplayParameters.BackendMeasurementType);
            }
            catch { }

            // Same -1 guard as the group overload: unparseable input changes nothing and returns
            // false.
            if (newDimension > -1f)
            {
                foreach (Dimension oD in windowset.Dimensions)
                {
                    if (oD.BackendName == dimension.BackendName)
                    {
                        DimensionList dimList = new DimensionList();
                        dimList.Add(dimension);
                        DimensionList bgDims = new DimensionList();
                        bgDims.Add(oD);
                        //Add all other dims since the frame needs to be figured
                        foreach (Dimension tempD in tipToTipDimensions)
                        {
                            // The lists are built the same way as in the group overload, except
                            // that the matching dimensions come from the window set.
                            if (!dimList.Contains(tempD))
                            {
                                dimList.Add(tempD);
                                bgDims.Add(GetDimension(windowset, tempD.BackendName));
                            }
                        }
                        // In this overload the change is always tracked, with no out flag. The
                        // frame is then worked out through the first mull window group's
                        // CommonDLL, which requires mullWindowGroups to have at least one entry.
                        windowset.TrackTipToTipDimensionChange(dimList, dimension, newDimension, answeredBy);
                        //Get the frame
                        windowgroup.mullWindowGroups[0].CommonDLL.GetFrameFromTipToTip(dimList, bgDims, windowset.TipToTipType, windowset);
                        foreach (Dimension d in bgDims)
                        {
                            if (oD.QuestionType == QuestionTypes.Float)
                            {
                                windowset.TrackDimensionChange(d, d.Value, answeredBy);
                            }
                            else
                            {
                                windowset.TrackDimensionChange(d, d.CurrentAnswer, answeredBy);
                            }
                        }
                        answeredQuestion = true;
                        break;
                    }
                }
            }
            return answeredQuestion;
        }

        /// <summary>
        /// This method applies a grille application question based off a passed in answer and wndow list.
        /// </summary>
        /// <param name="windowgroup">The current AWindowGroup.</param>
        /// <param name="question">THe question to apply the dimension to.</param>
        /// <param name="windowList">The related WIndowList.</param>
        /// <param name="ixWSIn">The index of the WindowSet to apply this to.</param>
        /// <param name="AnswerID">The Guid of the answer to apply.</param>
        /// <returns>Returns a bool whether the apply was successful or not.</returns>
        private static bool ApplyGrilleAppQuestionToWS(AWindowGroup windowgroup, Question question, WindowList windowList, List<Guid> windows,
            int ixWSIn, Guid AnswerID, AnsweredBy answeredby)
        {
            bool answeredQuestion = false;
            AWindowset windowSet = null;
            // A non-negative index targets a single window set and uses its windows, ignoring the
            // list passed in. Any negative index uses the given list instead.
            if (ixWSIn > -1)
            {
                windowSet = windowgroup.WindowSets[ixWSIn];
            }

            WindowList windowsToLoopOn;
            if (windowSet != null)
            {
                windowsToLoopOn = windowSet.Windows;
            }
            else
            {
                windowsToLoopOn = windowList;
            }

            foreach (AWindow oW in windowsToLoopOn)
            {
                if (oW.Grilleapp != null)
                {
                    foreach (Question oQ in oW.Grilleapp.Questions)
                    {
                        // Only the first question with the same display name on each window is
                        // considered; the break at the end of this block stops the question loop.
                        if (oQ.DisplayName == question.DisplayName)
                        {
                            // Grille app questions of any type other than Answer or Integer are
                            // skipped for that window.
                            if (oQ.QuestionType != QuestionTypes.Answer && oQ.QuestionType != QuestionTypes.IntegerType)
                            {
                                break;
                            }
                            foreach (Answer oA in oQ.Answers)
                            {
                                // The answer must both match the ID and be visible. Choosing the
                                // answer that is already current counts as no change.
                                if (oA.ID == AnswerID && oA.Visible)
                                {
                                    if (oA == oQ.CurrentAnswer)
                                    {
                                        // A window that already has the answer leaves the flag
                                        // as the earlier windows set it.
                                        break;
                                    }
                                    answeredQuestion = true;
                                    oW.Grilleapp.TrackQuestionChange(oQ, oA, answeredby);
                                    break;
                                }
                            } // for each answer
                            break;
                        } // if questions same
                    }// foreach question
                }
            } // foreach window

            if (answeredQuestion)
            {
                // After a change, a single target set refills its windows. Otherwise every window
                // set holding a listed window ID is refilled.
                if (windowSet != null)
                {
                    windowSet.FillWindowsWrap();
                }
                else
                {
                    CallWidowsetFillWindows(windowgroup, windows);
                }
            } // if answeredQuestion			
            return answeredQuestion;
        }

        /// <summary>
        /// This method applies a grille application question based off a passed in answer and wndow list.
        /// </summary>
        /// <param name="windowgroup">The current AWindowGroup.</param>
        /// <param name="question">THe question to apply the dimension to.</param>
        /// <param name="windowList">The related WIndowList.</param>
        /// <param name="ixWSIn">The index of the WindowSet to apply this to.</param>
        /// <param name="NumericDisplayParameters">AppBuilder display measurement that the dimensions are being handled in, generally when converting.</param>
        /// <returns>Returns a bool whether the apply was successful or not.</returns>
        private static bool ApplyGrilleAppQuestionToWS(AWindowGroup windowgroup, Question question, WindowList windowList, List<Guid> windows,
            int ixWSIn, string sAnswer, NumericDisplayParameters NumericDisplayParameters, AnsweredBy answeredby)
        {
            bool answeredQuestion = false;
            AWindowset windowSet = null;
            if (ixWSIn > -1)
            {
                windowSet = windowgroup.WindowSets[ixWSIn];
            }

            WindowList windowsToLoopOn;
            if (windowSet != null)
            {
                windowsToLoopOn = windowSet.Windows;
            }
            else
            {
                windowsToLoopOn = windowList;
            }

            foreach (AWindow oW in windowsToLoopOn)
            {
                if (oW.Grilleapp != null)
                {
                    foreach (Question oQ in oW.Grilleapp.Questions)
                    {
                        if (oQ.DisplayName == question.DisplayName)
                        {
                            // The branch follows the type of the incoming question, but the
                            // tracked question is the window's own copy, oQ.
                            if (question.QuestionType == QuestionTypes.Float)
                            {
                                try
                                {
                                    var localVendorValue = CommonFunctions.ParseFreeNumeric(sAnswer, question.UOMConversion,
                                        NumericDisplayParameters.ConvertMeasurementValues, NumericDisplayParameters.DisplayMeasurementType,
                                        NumericDisplayParameters.BackendMeasurementType);
                                    // The parsed value is compared with the incoming question's
                                    // current value, not with each window's copy.
                                    answeredQuestion = localVendorValue != question.CurrentFloatValue;
                                    if (answeredQuestion)
                                    {
                                        oW.Grilleapp.TrackQuestionChange(oQ, localVendorValue, answeredby);
                                    }

                                    break;

                                }
                                catch
                                {
                                    answeredQuestion = true;
                                    oW.Grilleapp.TrackQuestionChange(oQ, question.CurrentFloatValue, answeredby);
                                    break;
                                }
                            }
                            else if (oQ.QuestionType == QuestionTypes.Memo)
                            {
                                if (sAnswer != oQ.CurrentStringValue)
                                {
                                    answeredQuestion = true;
                                    oW.Grilleapp.TrackQuestionChange(oQ, sAnswer, answeredby);
                                    break;
                                }
                                else
                                {
                                    break;
                                }
                            }

                            if (oQ.QuestionType != QuestionTypes.Answer && oQ.QuestionType != QuestionTypes.IntegerType)
                            {
                                break;
                            }

                            foreach (Answer oA in oQ.Answers)
                            {
                                // Answers are matched by exact, case-sensitive display name, and
                                // only visible answers qualify.
                                if (oA.DisplayName.Equals(sAnswer) && oA.Visible == true)
                                {
                                    if (oA == oQ.CurrentAnswer)
                                    {
                                        break;
                                    }
                                    answeredQuestion = true;
                                    oW.Grilleapp.TrackQuestionChange(oQ, oA, answeredby);
                                    break;
                                }
                            } // for each answer
                            break;
                        } // if questions same
                    }// foreach question
                }
            } // foreach window

            if (answeredQuestion)
            {
                if (windowSet != null)
                {
                    windowSet.FillWindowsWrap();
                }
                else
                {
                    CallWidowsetFillWindows(windowgroup, windows);
                }
            }
            return answeredQuestion;
        }

        /// <summary>
        /// This method applies a grille pattern question based off a passed in answer and wndow list.
        /// </summary>
        /// <param name="windowgroup">The current AWindowGroup.</param>
        /// <param name="question">THe question to apply the dimension to.</param>
        /// <param name="windowList">The related WIndowList.</param>
        /// <param name="ixWSIn">The index of the WindowSet to apply this to.</param>
        /// <param name="NumericDisplayParameters">AppBuilder display measurement that the dimensions are being handled in, generally when converting.</param>
        /// <returns>Returns a bool whether the apply was successful or not.</returns>
        private static bool ApplyGrillePatternQuestionToWS(AWindowGroup windowgroup, Question question, WindowList windowList, List<Guid> windows,
            int ixWSIn, string sAnswer, NumericDisplayParameters NumericDisplayParameters, AnsweredBy answeredBy)
        {
            bool answeredQuestion = false;
            AWindowset windowSet = null;
            if (ixWSIn > -1)
            {
                windowSet = windowgroup.WindowSets[ixWSIn];
            }

            WindowList windowsToLoopOn;
            if (windowSet != null)
            {
                windowsToLoopOn = windowSet.Windows;
            }
            else
            {
                windowsToLoopOn = windowList;
            }

            foreach (AWindow oW in windowsToLoopOn)
            {
                if (oW.Grillepattern != null)
                {
                    // Pattern questions live on each glass of a window that has a grille pattern.
                    // The break at the end of the match block leaves only that glass's question
                    // loop, so every glass is visited.
                    foreach (Glass oG in oW.glass)
                    {
                        foreach (Question oQ in oG.Questions)
                        {
                            if (oQ.DisplayName == question.DisplayName)
                            {
                                // Same float, memo and answer handling as the grille app overload,
                                // but changes are tracked on the window's grille pattern.
                                if (question.QuestionType == QuestionTypes.Float)
                                {
                                    try
                                    {
                                        var localVendorValue = CommonFunctions.ParseFreeNumeric(sAnswer, question.UOMConversion,
                                            NumericDisplayParameters.ConvertMeasurementValues, NumericDisplayParameters.DisplayMeasurementType,
                                            NumericDisplayParameters.BackendMeasurementType);
                                        answeredQuestion = localVendorValue != question.CurrentFloatValue;
                                        if (answeredQuestion)
                                        {
                                            oW.Grillepattern.TrackQuestionChange(oQ, localVendorValue, answeredBy);
                                        }

                                        break;

                                    }
                                    catch
                                    {
                                        answeredQuestion = true;
                                        oW.Grillepattern.TrackQuestionChange(oQ, question.CurrentFloatValue, answeredBy);
                                        break;
                                    }
                                }
                                else if (oQ.QuestionType == QuestionTypes.Memo)
                                {
                                    if (sAnswer != oQ.CurrentStringValue)
                                    {
                                        answeredQuestion = true;
                                        oW.Grillepattern.TrackQuestionChange(oQ, sAnswer, answeredBy);
                                        break;
                                    }
                                    else
                                    {
                                        break;
                                    }
                                }

                                if (oQ.QuestionType != QuestionTypes.Answer && oQ.QuestionType != QuestionTypes.IntegerType)
                                {
                                    break;
                                }
                                foreach (Answer oA in oQ.Answers)
                                {
                                    if (oA.DisplayName.Equals(sAnswer) && oA.Visible == true)
                                    {
                                        if (oA == oQ.CurrentAnswer)
                                        {
                                            break;
                                        }
                                        answeredQuestion = true;
                                        oW.Grillepattern.TrackQuestionChange(oQ, oA, answeredBy);
                                        break;
                                    }
                                } // for each answer
                                break;
                            } // if questions same
                        }// foreach question
                    }
                }
            } // foreach window

            if (answeredQuestion)
            {
                if (windowSet != null)
                {
                    windowSet.FillWindowsWrap();
                }
                else
                {
                    CallWidowsetFillWindows(windowgroup, windows);
                }
            }

            return answeredQuestion;
        }

        /// <summary>
        /// This method fills the Wondows based on the passed in list of windows and the AWindowGroup.
        /// </summary>
        /// <param name="windowgroup">The current AWindowGroup</param>
        /// <param name="windows">List of window backend ids</param>
        private static void CallWidowsetFillWindows(AWindowGroup windowgroup, List<Guid> windows)
        {
            foreach (AWindowset oWS in GetWindowSets(windowgroup, windows))
            {
                oWS.FillWindowsWrap();
            }
        }

        /// <summary>
        /// This method gets all the appropriate window sets based upon the current AWindowgroup and list of windows
        /// </summary>
        /// <param name="windowgroup">Current AWindowgroup</param>
        /// <param name="windows">List of window backend ids</param>
        /// <returns>Returns a list of window sets.</returns>
        private static WindowSetList GetWindowSets(AWindowGroup windowgroup, List<Guid> windows)
        {
            var results = new WindowSetList();
            foreach (AWindowset set in windowgroup.WindowSets)
            {
                // A set is added once, as soon as any of its units is in the ID list.
                // EnumerateThroughUnits is called with true, and the result keeps the group's set
                // order.
                foreach (AWindow oW in EnumerateThroughUnits(set, true))
                {
                    if (windows.Contains(oW.ID))
                    {
                        results.Add(set);
                        break;
                    }
                }
            }

            return results;
        }

        /// <summary>
        /// This method applies a question based off a passed in answer and wndow list.
        /// </summary>
        /// <param name="windowgroup">The current AWindowGroup.</param>
        /// <param name="questionGroup">THe question group to apply the dimension to.</param>
        /// <param name="question">THe question to apply the dimension to.</param>
        /// <param name="windowList">The related WIndowList.</param>
        /// <param name="ixWSIn">The index of the WindowSet to apply this to.</param>
        /// <param name="AnswerID">The Guid of the answer to apply.</param>
        /// <returns>Returns a bool whether the apply was successful or not.</returns>
        private static bool ApplyQuestionToWS(AWindowGroup windowgroup, QuestionGroup questionGroup, Question question, WindowList windowList,
            int ixWSIn, Guid AnswerID, AnsweredBy answeredBy)
        {
            // apply the value to the windows
            var applicator = new Applicator(windowgroup);
            // The set index and window-set lookup are not used here; the answer goes to every
            // window in the list passed in.
            return applicator.ApplyQuestionToWindowList(questionGroup, question, AnswerID, windowList, answeredBy);
        }

        /// <summary>
        /// This method applies a question based off a passed in answer and wndow list.
        /// </summary>
        /// <param name="windowgroup">The current AWindowGroup.</param>
        /// <param name="questionGroup">THe question group to apply the dimension to.</param>
        /// <param name="question">THe question to apply the dimension to.</param>
        /// <param name="windowList">The related WIndowList.</param>
        /// <param name="ixWSIn">The index of the WindowSet to apply this to.</param>
        /// <param name="NumericDisplayParameters">AppBuilder display measurement that the dimensions are being handled in, generally when converting.</param>
        /// <returns>Returns a bool whether the apply was successful or not.</returns>
        private static bool ApplyQuestionToWS(AWindowGroup windowgroup, QuestionGroup questionGroup, Question question, WindowList windowList, int ixWSIn, string sAnswer, NumericDisplayParameters NumericDisplayParameters, AnsweredBy answeredBy)
        {
            // boolean indicating if the new value is different from the old one
            bool answeredQuestion = false;

            var applicator = new Applicator(windowgroup);
            switch (question.QuestionType)
            {
                // Only Memo and Float are handled. Any other question type returns false without
                // applying anything.
                case QuestionTypes.Memo:
                    answeredQuestion = applicator.ApplyQuestionToWindowList(questionGroup, question, sAnswer, windowList, answeredBy);
                    break;
                case QuestionTypes.Float:
                    var questionAnswer = 0f;
                    var validAnswer = false;
                    try
                    {
                        questionAnswer = CommonFunctions.ParseFreeNumeric(sAnswer, question.UOMConversion,
                            NumericDisplayParameters.ConvertMeasurementValues, NumericDisplayParameters.DisplayMeasurementType,
                            NumericDisplayParameters.BackendMeasurementType);
                        validAnswer = true;
                    }
                    catch
                    {
                        //ignore invalid values, leave them blank
                        answeredQuestion = true;
                    }
                    // A value equal to the current value is not applied and returns false.
                    if (validAnswer && (questionAnswer != question.CurrentFloatValue))
                    {
                        answeredQuestion = applicator.ApplyQuestionToWindowList(questionGroup, question, questionAnswer, windowList, answeredBy);
                    }
                    break;
            }

            return answeredQuestion;
        }

        /// <summary>
        /// This method applies a dimension based off a passed in answer and wndow list.
        /// </summary>
        /// <param name="windowgroup">The current AWindowGroup.</param>
        /// <param name="dimension">THe dimension to apply.</param>
        /// <param name="windowList">The related WIndowList.</param>
        /// <param name="ixWSIn">The index of the WindowSet to apply this to.</param>
        /// <param name="AnswerID">The Guid of the answer to apply.</param>
        /// <returns>Returns a bool whether the apply was successful or not.</returns>
        private static bool ApplyDimensionToWS(AWindowGroup windowgroup, Dimension dimension, WindowList windowList, List<Guid> windows,
            int ixWSIn, Guid AnswerID, AnsweredBy answeredBy)
        {
            var applicator = new Applicator(windowgroup);

            AWindowset windowSet;
            // With a set index, only that set receives the answer, using the window list passed
            // in. Otherwise each set in the selection gets just its own selected windows.
            if (ixWSIn > -1)
            {
                windowSet = windowgroup.WindowSets[ixWSIn];
                return applicator.ApplyDimensionToWindowList(dimension, AnswerID, windowList, windowSet, answeredBy);
            }

            bool applyDimension = false;
            foreach (var ws in windowgroup.GetWindowSetGroup(windows))
            {
                // The result is true when any set accepted the answer. Every set is still visited,
                // even after one has accepted it.
                if (applicator.ApplyDimensionToWindowList(dimension, AnswerID, ws.Windows, ws.Windowset, answeredBy))
                {
                    applyDimension = true;
                }
            }

            return applyDimension;
        }

        /// <summary>
        /// This method applies a dimension based off a passed in answer and wndow list.
        /// </summary>
        /// <param name="windowgroup">The current AWindowGroup.</param>
        /// <param name="dimension">THe dimension to apply.</param>
        /// <param name="windowList">The related WIndowList.</param>
        /// <param name="ixWSIn">The index of the WindowSet to apply this to.</param>
        /// <param name="NumericDisplayParameters">AppBuilder display measurement that the dimensions are being handled in, generally when converting.</param>
        /// <returns>Returns a bool whether the apply was successful or not.</returns>
        private static bool ApplyDimensionToWS(AWindowGroup windowgroup, Dimension dimension, WindowList windowList, List<Guid> windows, int ixWSIn,
            string sAnswer, NumericDisplayParameters NumericDisplayParameters, AnsweredBy answeredBy)
        {
            bool answeredQuestion = false;
            var applicator = new Applicator(windowgroup);

            AWindowset windowSet = null;
            if (ixWSIn > -1)
            {
                windowSet = windowgroup.WindowSets[ixWSIn];
            }

            // Only Float dimensions are handled. Any other type returns false.
            switch (dimension.QuestionType)
            {
                case QuestionTypes.Float:
                    var dimensionAnswer = 0f;
                    var validAnswer = false;
                    try
                    {
                        dimensionAnswer = CommonFunctions.ParseFreeNumeric(sAnswer, dimension.ConvertUOM,
                            NumericDisplayParameters.ConvertMeasurementValues, NumericDisplayParameters.DisplayMeasurementType,
                            NumericDisplayParameters.BackendMeasurementType);
                        validAnswer = true;
                    }
                    catch
                    {
                        //ignore invalid inputs, blank them
                        answeredQuestion = true;
                    }

                    // A value equal to the dimension's current value is skipped. Otherwise it is
                    // applied either to the chosen set or to each selected set with that set's own
                    // windows.
                    if (validAnswer && (dimensionAnswer != dimension.Value))
                    {
                        if (windowSet != null)
                        {
                            answeredQuestion = applicator.ApplyDimensionToWindowList(dimension, dimensionAnswer, windowList, windowSet, answeredBy);
                        }
                        else
                        {
                            foreach (var set in windowgroup.GetWindowSetGroup(windows))
                            {
                                if (applicator.ApplyDimensionToWindowList(dimension, dimensionAnswer, set.Windows, set.Windowset, answeredBy))
                                {
                                    answeredQuestion = true;
                                }
                            }
                        }
                    }
                    break;
            }

            return answeredQuestion;
        }
    }
}
