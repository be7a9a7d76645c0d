/*
 * Loads a window set by ID into the shared windowgroup field through NewWindowGroupFromWSID, then
 * either fills it out and converts it to a line item, or reads call sizes, frame limitations or
 * testing dimensions from it. Filling out keeps a fixed order: global changes ranked before the
 * dimensions, then required and custom dimension answers, one update pass, defaults for anything
 * still unanswered, the later global changes and wrapping questions, and finally drawing. The
 * GetAnswerForFirstUnanswered overloads pick one visible, unlocked, unanswered item at a time,
 * searching sub-units depth first. Their callers apply that pick, run RunUpdateTheWorld and repeat
 * up to 1000 times, so each pick sees the recalculated state. Several public methods replace
 * windowgroup, so calls on one instance share that state.
 */
using TormeVex;
using TormeVex.ABTesting;
using TormeVex.Quotation;
using ZALDETIA.CommonUI;
using WeltaRia.BusinessLogic;
using WeltaRia.CommonQAManagement;
using WeltaRia.Data;
using ZALDETIA.WindowClassLibrary;
using System;
using System.Collections.Generic;

namespace WeltaRia
{
	public partial class WindowAndDoorConfigurator :
		System.MarshalByRefObject,
		IABTestConsumer,
		IABTestConsumerInAppDomain,
		IConfigurator,
		IWindowAndDoorConfigurator,
		IConfiguratorNoDomain
	{
		#region Public

        #region Methods

        /// <summary>
        /// Returns false when the group cannot be built or does not hold exactly one windowset with
        /// exactly one window; otherwise replaces lim with the converted group and returns true.
        /// Exceptions propagate after the finally block has run.
        /// </summary>
        public bool NewLineItemMasterFromCustomDimension(int windowsetID, GlobalChangeList attributes, ref clsLineItemMaster lim, Dictionary<string, string> customDimensionsAndAnswers, out GlobalChangesResultInfoList results)
        {
            // Paired with the call in the finally block, which passes false on every exit,
            // including the early false returns.
            ModfifyPkErrorXML(true);

            try
            {
                // Created before any early return so the out parameter is always assigned; every
                // global-change call below adds its outcomes to this same list.
                results = new GlobalChangesResultInfoList();
                bool bIsRecalculationRequired = true;
                bool bFoundVisibleQuestions = false;
                if (NewWindowGroupFromWSID(windowsetID) == false)
                {
                    return false;
                }

                AWindowGroup oWG = windowgroup;

                // The indexing of WindowSets[0] and Windows[0] below depends on this check.
                if (oWG.WindowSets.Count != 1 || oWG.WindowSets[0].Windows.Count != 1)
                {
                    // Should be one and wiht one window
                    return false;
                }

                AWindowset oWS = oWG.WindowSets[0];
                AWindow oW = oWS.Windows[0];

                bool ApplyGlobalChangesToInvisibleQandA = oWG.ParadigmPlusAppConfig.ApplyGlobalChangesToInvisibleQandA;

                // Do order dimensions before everything else in this order: window, windowset, then grille
                int iMinPossibleGrilleOrder = (oW.DimensionGroup.GroupOrder == 0) ? int.MinValue : oW.DimensionGroup.GroupOrder;
                // A GroupOrder of 0 is treated as unset: the dimension order becomes int.MinValue
                // and the grille order becomes int.MaxValue. Example: dimension order 5 and grille
                // order 3 give min 5, max 3 and startup 3. Window questions up to 3 are applied
                // first, then grilles, then window questions from 3 to 5, and after the dimensions
                // the window questions from 5 upward.
                int iMaxPossibleGrilleOrder = (oW.GrilleQuestionGroup.GroupOrder == 0) ? int.MaxValue : oW.GrilleQuestionGroup.GroupOrder;
                int iStartupMaxPossibleOrder = (iMinPossibleGrilleOrder <= iMaxPossibleGrilleOrder) ? iMinPossibleGrilleOrder : iMaxPossibleGrilleOrder;

                AWindowGroup WindowGroupAfterMirrorPatternRecalc = null;

                // Skipped when the dimension group order is 0, because startup is then
                // int.MinValue and no window-question range comes before the dimensions.
                if (iStartupMaxPossibleOrder != int.MinValue)
                {
                    // Before dimensions, window questions
                    BusinessLogicGlobalChanges.ApplyGlobalChangesToWindowQuestions(oWG, attributes, null, true, true, true, ref bIsRecalculationRequired, ref bFoundVisibleQuestions, results, true,
                                 int.MinValue, iStartupMaxPossibleOrder, null, ApplyGlobalChangesToInvisibleQandA, ref WindowGroupAfterMirrorPatternRecalc, AnsweredBy.PPConfigurator_APIInvokation);
                }


                // True only when the grille group ranks before the dimension group. Both orders
                // must then be set, because an unset grille order becomes int.MaxValue and can
                // never be the smaller value.
                if (iMaxPossibleGrilleOrder < iMinPossibleGrilleOrder)
                {
                    // Before dimensions, grilles
                    BusinessLogicGlobalChanges.ApplyGlobalChangesToGrilles(oWG, attributes, null, true, true, ref bIsRecalculationRequired, ref bFoundVisibleQuestions, results, true,
                            null, ApplyGlobalChangesToInvisibleQandA, AnsweredBy.PPConfigurator_APIInvokation);

                    // Before dimensions, window questions
                    BusinessLogicGlobalChanges.ApplyGlobalChangesToWindowQuestions(oWG, attributes, null, true, true, true, ref bIsRecalculationRequired, ref bFoundVisibleQuestions, results, true,
                                 iMaxPossibleGrilleOrder, iMinPossibleGrilleOrder, null, ApplyGlobalChangesToInvisibleQandA, ref WindowGroupAfterMirrorPatternRecalc,
                                 AnsweredBy.PPConfigurator_APIInvokation);
                }

                // The two empty dictionaries are outputs that the library call fills; the custom
                // answers and the windowset are its inputs.
                CustomDimensionRequiredAnswersParameters listRequiredAnswers
                   = new CustomDimensionRequiredAnswersParameters
                   {
                      RequiredWindowDimensionAnswers = new Dictionary<Dimension, Answer>(),
                      RequiredWindowsetDimensionAnswers = new Dictionary<Dimension, Answer>(),
                      CustomDimensionsAndAnswers = customDimensionsAndAnswers,
                      Windowset = oWS,
                   };

                IDataAccess dataAccessObject = oDA;
                // The explicit cast throws InvalidCastException if the data access returns any
                // other library type.
                AVSALibrary library = (AVSALibrary) dataAccessObject.GetLibrary();

                library.GetRequiredCustomDimensionAnswersForPKTesting(listRequiredAnswers);

                // Apply the dimension answers
                foreach (KeyValuePair<Dimension, Answer> item in listRequiredAnswers.RequiredWindowDimensionAnswers)
                {
                    // Required answers are tracked before the caller's custom answers, so a custom
                    // answer for the same dimension is tracked later.
                    oW.TrackDimensionChange(item.Key, item.Value, AnsweredBy.SystemCommonLogic);
                }

                // Apply the dimension answers
                foreach (KeyValuePair<Dimension, Answer> item in listRequiredAnswers.RequiredWindowsetDimensionAnswers)
                {
                    oWS.TrackDimensionChange(item.Key, item.Value, AnsweredBy.SystemCommonLogic);
                }

                // Apply Custom Dimensions
                Dictionary<Dimension, Answer> dictWindowDims = new Dictionary<Dimension, Answer>();
                Dictionary<Dimension, Answer> dictWindowsetDims = new Dictionary<Dimension, Answer>();
                // Each name is matched against the window's dimensions first, then against the
                // windowset's. A name found on the window never reaches the windowset, even when
                // its answer text matches nothing. A name or answer matching nothing is skipped,
                // because the code treats a null from these indexers as no match.
                foreach (string name in customDimensionsAndAnswers.Keys)
                {
                    Dimension oD = oW.Dimensions[name];
                    if (oD != null)
                    {
                        Answer answer = oD.Answers[customDimensionsAndAnswers[name]];
                        if (answer != null)
                        {
                            dictWindowDims.Add(oD, answer);
                        }
                        continue;
                    }

                    oD = oWS.Dimensions[name];
                    if (oD != null)
                    {
                        Answer answer = oD.Answers[customDimensionsAndAnswers[name]];
                        if (answer != null)
                        {
                            dictWindowsetDims.Add(oD, answer);
                        }
                    }
                }

                // The collected answers are applied only after the lookup loop has finished, so
                // lookups are not made against partly updated dimensions.
                foreach (KeyValuePair<Dimension, Answer> kvp in dictWindowDims)
                {
                    oW.TrackDimensionChange(kvp.Key, kvp.Value, AnsweredBy.SystemCommonLogic);
                }

                foreach (KeyValuePair<Dimension, Answer> kvp in dictWindowsetDims)
                {
                    oWS.TrackDimensionChange(kvp.Key, kvp.Value, AnsweredBy.SystemCommonLogic);
                }

                // A single update after all dimension changes, the only call in this flow that
                // passes calcLimitations as true.
                RunUpdateTheWorld(oWG, false, false, false, true);

                // Windowset dimensions are defaulted before the window and its sub-units, so
                // window choices see the windowset's answers.
                AnswerUnansweredDimensions(oWG, oWS);
                AnswerUnansweredDimensions(oWG, oW);

                // do the inverse of what is done above
                if (iMaxPossibleGrilleOrder < iMinPossibleGrilleOrder)
                {
                    // Grilles and the lower window questions were already applied before the
                    // dimensions, so only the range from the dimension order upward is left.
                    BusinessLogicGlobalChanges.ApplyGlobalChangesToWindowQuestions(oWG, attributes, null, true, true, true, ref bIsRecalculationRequired, ref bFoundVisibleQuestions, results, true,
                                     iMinPossibleGrilleOrder, int.MaxValue, null, ApplyGlobalChangesToInvisibleQandA, ref WindowGroupAfterMirrorPatternRecalc, AnsweredBy.PPConfigurator_APIInvokation);
                }
                else
                {
                    // Example with dimension order 0 and grille order 3: min is int.MinValue, so
                    // this covers window questions up to 3, then grilles, then 3 to int.MaxValue.
                    BusinessLogicGlobalChanges.ApplyGlobalChangesToWindowQuestions(oWG, attributes, null, true, true, true, ref bIsRecalculationRequired, ref bFoundVisibleQuestions, results, true,
                                 iMinPossibleGrilleOrder, iMaxPossibleGrilleOrder, null, ApplyGlobalChangesToInvisibleQandA, ref WindowGroupAfterMirrorPatternRecalc,
                                 AnsweredBy.PPConfigurator_APIInvokation);

                    BusinessLogicGlobalChanges.ApplyGlobalChangesToGrilles(oWG, attributes, null, true, true, ref bIsRecalculationRequired, ref bFoundVisibleQuestions, results, true,
                            null, ApplyGlobalChangesToInvisibleQandA, AnsweredBy.PPConfigurator_APIInvokation);

                    // Skipped when the grille order is unset, because the call above already ran
                    // up to int.MaxValue.
                    if (iMaxPossibleGrilleOrder != int.MaxValue)
                    {
                        BusinessLogicGlobalChanges.ApplyGlobalChangesToWindowQuestions(oWG, attributes, null, true, true, true, ref bIsRecalculationRequired, ref bFoundVisibleQuestions, results, true,
                                    iMaxPossibleGrilleOrder, int.MaxValue, null, ApplyGlobalChangesToInvisibleQandA, ref WindowGroupAfterMirrorPatternRecalc,
                                    AnsweredBy.PPConfigurator_APIInvokation);
                    }
                }

                // Defaults fill only what the global changes left blank, so attributes the caller
                // supplied take precedence.
                AnswerUnansweredQuestions(oWG, oW);
                AnswerUnansweredGrilles(oWG, oW);

                // Wrap Questions in this order: windowgroup, then window
                BusinessLogicGlobalChanges.ApplyGlobalChangesToWrappingQuestions(oWG, attributes, null, true, true, true, ref bIsRecalculationRequired, ref bFoundVisibleQuestions, results, true, null, ApplyGlobalChangesToInvisibleQandA,
                   ref WindowGroupAfterMirrorPatternRecalc, AnsweredBy.PPConfigurator_APIInvokation);
                AnswerUnansweredWrappingQuestions(oWG);

                // In the case that they have chosen Dimensions but call MUIP, we have to make sure that the 
                // StartX and StartY values have been calculated, just in case no window questions have been answered
                // that would cause those values to be calculated automatically.
                if (!oWG.DrawMeUpdatesStartYs)
                {
                    oWG.CalculateStartYs();
                }

                // Drawing, grille steps and limitations run last, on the fully answered group,
                // before it is converted to the line item.
                oWG.DrawMe();
                oWG.GrilleEngine.SetupSteps();
                oWG.GrilleEngine.ApplyGrilles();
                oWG.CalcAllLimitations(true, false);

                // The status passed is InProgress; the caller's lim reference is replaced by the
                // returned object.
                lim = ConvertWGToLIMForNewLine(lim, oWG, ConfigurationStatus.InProgress, false, true);
            }
            finally
            {
                ModfifyPkErrorXML(false);
            }
            return true;
        }

		/// <summary>
		/// Any measurement type other than WindowWidth maps to height. The list stays empty if the
		/// group cannot be built or no call-size dimension matches, because GetValidCallSizeAnswers
		/// returns an empty list for a null dimension.
		/// </summary>
		public IEnumerable<string> GetValidWindowCallSizesForWindowset(int windowsetId, FrameMeasurementType measurementType, clsLineItemMaster lim)
		{
			ModfifyPkErrorXML(true);

			List<string> retVal = new List<string>();
			MeasurementTypes type = (measurementType == FrameMeasurementType.WindowWidth)
				? MeasurementTypes.Width_Dim
				: MeasurementTypes.Height_Dim;

			if (NewWindowGroupFromWSID(windowsetId))
			{
				AWindowGroup oWG = windowgroup;
				// skipLockCheck is true here, so a locked call-size dimension still lists its
				// sizes.
				Dimension validDimension = GetValidCallSizeDimension(oWG.WindowSets[0].Windows[0], type, true);

				foreach (Answer answer in GetValidCallSizeAnswers(validDimension, oWG.ParadigmPlusAppConfig))
				{
					retVal.Add(answer.DisplayName);
				}
			}

			return retVal;
		}

		/// <summary>
		/// Keeps only the four frame width and height limits by exact backend name; the result is
		/// empty if the group cannot be built.
		/// </summary>
		public IDictionary<string, string> GetLimitationsListForWindowset(int windowsetId)
		{
			ModfifyPkErrorXML(true);

			Dictionary<string, string> retVal = new Dictionary<string, string>();

			if (NewWindowGroupFromWSID(windowsetId))
			{
				AWindowset oWS = windowgroup.WindowSets[0];
				List<LimitationValue> values = oDA.GetLimitationValues(oWS.SeriesID, oWS.ProductType, oWS.Shape, oWS.BaseProductType, oWS.ProductConfiguration, true);

				foreach (LimitationValue value in values)
				{
					if (value.BackendName == "Min Frame Width" || value.BackendName == "Max Frame Width" || value.BackendName == "Min Frame Height" || value.BackendName == "Max Frame Height")
					{
						retVal.Add(value.BackendName, value.Value);
					}
				}
			}

			return retVal;
		}

		/// <summary>
		/// Returns null when the library yields no dimensions, and an empty object when the group
		/// cannot be built. Each dimension overwrites the same retVal, so the result holds the
		/// names and answers of the last dimension in the list.
		/// </summary>
		public CustomDimension GetPKTestingCustomDimensions(int windowsetId)
		{
			ModfifyPkErrorXML(true);
			AVSALibrary library = (AVSALibrary)oDA.GetLibrary();
			CustomDimension retVal = new CustomDimension();

			if (NewWindowGroupFromWSID(windowsetId))
			{
				AWindowGroup oWG = windowgroup;

				CustomDimensionsParameters listDimQs = new CustomDimensionsParameters();
				listDimQs.Dimensions = new DimensionList();
				listDimQs.Windowset = oWG.WindowSets[0];

				library.GetPKTestingCustomDimensions(listDimQs);
				if (listDimQs.Dimensions.Count == 0)
				{
					return null;
				}

				foreach (Dimension dim in listDimQs.Dimensions)
				{
					List<CustomDimensionAsnswer> answers = new List<CustomDimensionAsnswer>();
					foreach (Answer ans in dim.Answers)
					{
						CustomDimensionAsnswer answer = new CustomDimensionAsnswer();
						answer.BackendName = ans.BackendName;
						answer.DisplayName = ans.DisplayName;
						answers.Add(answer);
					}
					retVal.BackendName = dim.BackendName;
					retVal.DisplayName = dim.DisplayName;
					retVal.Answers = answers;
				}
			}

			return retVal;
		}

		/// <summary>
		/// Each pass answers the first unanswered windowset dimension and reruns the update, which
		/// may show or unlock further dimensions. The loop ends when none is left, or after 1000
		/// passes.
		/// </summary>
		private void AnswerUnansweredDimensions(AWindowGroup windowgroup, AWindowset windowSet)
		{
			for (int i = 0; i < 1000; ++i)
			{
				Dimension foundD;
				Answer foundA;
				if (!GetAnswerForFirstUnanswered(windowSet.Dimensions, out foundD, out foundA))
				{
					break;
				}
				windowSet.TrackDimensionChange(foundD, foundA, AnsweredBy.PPConfigurator_APIInvokation);
				RunUpdateTheWorld(windowgroup, true, true, true, false);
			}
		}

		/// <summary>
		/// Same loop for a window; the found dimension may belong to a sub-unit, so the change is
		/// tracked on foundW rather than on window.
		/// </summary>
		private void AnswerUnansweredDimensions(AWindowGroup windowgroup, AWindow window)
		{
			for (int i = 0; i < 1000; ++i)
			{
				AWindow foundW;
				Dimension foundD;
				Answer foundA;
				if (!GetAnswerForFirstUnanswered(window, out foundW, out foundD, out foundA))
				{
					break;
				}
				foundW.TrackDimensionChange(foundD, foundA, AnsweredBy.PPConfigurator_APIInvokation);
				RunUpdateTheWorld(windowgroup, true, true, true, false);
			}
		}

		/// <summary>
		/// Same pattern for window questions, but the update is called with resetGrilleTruncation
		/// false.
		/// </summary>
		private void AnswerUnansweredQuestions(AWindowGroup windowgroup, AWindow window)
		{
			for (int i = 0; i < 1000; ++i)
			{
				AWindow foundW;
				QuestionGroup foundG;
				Question foundQ;
				Answer foundA;
				if (!GetAnswerForFirstUnanswered(window, out foundW, out foundG, out foundQ, out foundA))
				{
					break;
				}
				foundW.TrackQuestionChange(foundQ, foundA, AnsweredBy.PPConfigurator_APIInvokation);
				RunUpdateTheWorld(windowgroup, true, false, true, false);
			}
		}

		/// <summary>
		/// Does nothing unless grilles are visible. A grille app counts as unchosen when it is null
		/// or its display name is blank, and the first visible app with a name is then applied. Its
		/// questions are defaulted next, then the pattern in the same way, and each change is
		/// followed by an update.
		/// </summary>
		private void AnswerUnansweredGrilles(AWindowGroup windowgroup, AWindow window)
		{
			if (BusinessLogicQandA.AreGrillesVisible(window))
			{
				if (window.Grilleapp == null || window.Grilleapp.DisplayName.Trim().Length == 0)
				{
					foreach (AGrilleApp app in window.AllGrilleApps)
					{
						if (app.Visible && app.DisplayName.Trim().Length > 0)
						{
							window.GrilleEngine.ApplyGrilleAppToWindow(window, app);
							window.GrilleAppAnsweredBy = AnsweredBy.PPConfigurator_APIInvokation;
							RunUpdateTheWorld(windowgroup, true, true, true, false);
							break;
						}
					}
				}

				if (window.Grilleapp != null)
				{
					for (int i = 0; i < 1000; ++i)
					{
						Question foundQ;
						Answer foundA;
						if (!GetAnswerForFirstUnanswered(window.Grilleapp.Questions, out foundQ, out foundA))
						{
							break;
						}
						window.Grilleapp.TrackQuestionChange(foundQ, foundA, AnsweredBy.PPConfigurator_APIInvokation);
						RunUpdateTheWorld(windowgroup, true, true, true, false);
					}

					if (window.Grillepattern == null || window.Grillepattern.DisplayName.Trim().Length == 0)
					{
						foreach (AGrillePattern pattern in window.AllGrillePatterns)
						{
							if (pattern.Visible && pattern.DisplayName.Trim().Length > 0)
							{
								window.GrilleEngine.ApplyGrillePatternToWindow(window, pattern);
								window.GrillePatternAnsweredBy = AnsweredBy.PPConfigurator_APIInvokation;
								RunUpdateTheWorld(windowgroup, true, true, true, false);
								break;
							}
						}
					}

					if (window.Grillepattern != null)
					{
						for (int i = 0; i < 1000; ++i)
						{
							Question foundQ;
							Answer foundA;
							if (!GetAnswerForFirstUnanswered(window.Grillepattern.Questions, out foundQ, out foundA))
							{
								break;
							}
							window.Grillepattern.TrackQuestionChange(foundQ, foundA, AnsweredBy.PPConfigurator_APIInvokation);
							// The pattern layout is reapplied after each answer, before the
							// update.
							window.Grillepattern.ApplyLayout();
							RunUpdateTheWorld(windowgroup, true, true, true, false);
						}
					}
				}
			}
		}

		/// <summary>
		/// Each pass looks only at the first entry of mullWindowGroups. It returns when that entry
		/// has nothing left to answer; otherwise it answers one question and the break starts the
		/// next pass. With no entries, every pass does nothing until the 1000 passes end.
		/// </summary>
		private void AnswerUnansweredWrappingQuestions(AWindowGroup windowgroup)
		{
			for (int i = 0; i < 1000; ++i)
			{
				foreach (AMullWindowGroup wg in windowgroup.mullWindowGroups)
				{
					QuestionGroup foundQG;
					Question foundQ;
					Answer foundA;
					if (!GetAnswerForFirstUnanswered(wg.WrappingDLL.QuestionGroups, out foundQG, out foundQ, out foundA))
					{
						return;
					}
					wg.WrappingDLL.TrackQuestionChange(foundQ, foundA, AnsweredBy.PPConfigurator_APIInvokation);
					RunUpdateTheWorld(windowgroup, true, true, false, false);
					break;
				}
			}
		}

       

		/// <summary>
		/// Applies a width call size, and a height call size when any exist, by display name; an
		/// empty name means the first valid answer. Returns false if a size is missing or the
		/// update changed it. Otherwise fills the empty names and sets the next combination.
		/// Example: widths 24 and 30, heights 36 and 48, both names empty. The call applies 24 by
		/// 36 and sets next to 24 by 48. That call returns next width 30 with a null height, which
		/// then starts again at 36. Each next found adds 1 to numberOfFrameSizeAvailable.
		/// </summary>
		private bool ApplyCallSizeAndFindNext(AWindowGroup oWG, AWindowset oWS, AWindow oW, ref string widthDisplayName, ref string heightDisplayName, out string nextWidthDisplayName, out string nextHeightDisplayName, ref int numberOfFrameSizeAvailable)
		{
			nextWidthDisplayName = null;
			nextHeightDisplayName = null;

			Dimension oDWidth = GetValidCallSizeDimension(oW, MeasurementTypes.Width_Dim, false);
			AnswerList oWidthAnswers = GetValidCallSizeAnswers(oDWidth, oWG.ParadigmPlusAppConfig);
			if (oWidthAnswers.Count == 0)
			{
				return false;
			}

			Answer oAWidth = FindCurrentCallSize(oWidthAnswers, widthDisplayName);
			if (oAWidth == null)
			{
				return false;
			}

			// The width is set on the windowset and also tracked as a window dimension change,
			// then updated before the height is looked up, because the width can change which
			// heights are valid.
			oWS.SetWindowWidth(oW.ID, oAWidth, false, true, false, AnsweredBy.SystemCommonLogic);
			oW.TrackDimensionChange(oDWidth, oAWidth, AnsweredBy.SystemCommonLogic);
			RunUpdateTheWorld(oWG, true, true, true, false);

			Dimension oDHeight = GetValidCallSizeDimension(oW, MeasurementTypes.Height_Dim, false);
			AnswerList oHeightAnswers = GetValidCallSizeAnswers(oDHeight, oWG.ParadigmPlusAppConfig);
			Answer oAHeight = null;
			// Height is optional: with no valid height answers, oAHeight stays null and the window
			// keeps whatever height it has.
			if (oHeightAnswers.Count != 0)
			{
				oAHeight = FindCurrentCallSize(oHeightAnswers, heightDisplayName);
				if (oAHeight == null)
				{
					return false;
				}
				oW.TrackDimensionChange(oDHeight, oAHeight, AnsweredBy.SystemCommonLogic);
				RunUpdateTheWorld(oWG, true, true, true, false);
			}

			//not enough frame sizes could be applied, widths and heights got adjusted automatically.
			if (!string.IsNullOrEmpty(widthDisplayName))
			{
				if (oDWidth.CurrentAnswer == null || oDWidth.CurrentAnswer.DisplayName != widthDisplayName)
				{
					return false;
				}
			}
			if (!string.IsNullOrEmpty(heightDisplayName) && oDHeight != null)
			{
				if (oDHeight.CurrentAnswer == null || oDHeight.CurrentAnswer.DisplayName != heightDisplayName)
				{
					return false;
				}
			}

			if (String.IsNullOrEmpty(widthDisplayName))
			{
				widthDisplayName = oAWidth.DisplayName;
			}

			if (string.IsNullOrEmpty(heightDisplayName) && oAHeight != null)
			{
				heightDisplayName = oAHeight.DisplayName;
			}

			// When the height list is empty, heightDisplayName is still empty here, so this
			// returns null and the search moves to the next width.
			Answer oANextHeight = FindNextCallSize(oHeightAnswers, heightDisplayName);
			if (oANextHeight == null)
			{
				Answer oANextWidth = FindNextCallSize(oWidthAnswers, widthDisplayName);
				if (oANextWidth != null)
				{
					nextWidthDisplayName = oANextWidth.DisplayName;
					numberOfFrameSizeAvailable = numberOfFrameSizeAvailable + 1;
				}
			}
			else
			{
				nextWidthDisplayName = widthDisplayName;
				nextHeightDisplayName = oANextHeight.DisplayName;
				numberOfFrameSizeAvailable = numberOfFrameSizeAvailable + 1;
			}

			//frame height dimension is missing on head jamb or sill.
			if (string.IsNullOrEmpty(heightDisplayName))
			{
				if (oDHeight == null)
				{
					// Fetched again with skipLockCheck true, so a locked height dimension can
					// still report its current answer through the ref name.
					oDHeight = GetValidCallSizeDimension(oW, MeasurementTypes.Height_Dim, true);
				}

				if (oDHeight != null && oDHeight.CurrentAnswer != null)
				{
					heightDisplayName = oDHeight.CurrentAnswer.DisplayName.Trim();
				}
			}

			return true;
		}

		/// <summary>
		/// Returns the first dimension that matches the measurement kind, is discrete and is
		/// visible, directly or through common logic. Unless skipLockCheck is set, it must also be
		/// unlocked or common-locked. Returns null when none qualifies.
		/// </summary>
		private Dimension GetValidCallSizeDimension(AWindow window, MeasurementTypes type, bool skipLockCheck)
		{
			foreach (Dimension dim in window.Dimensions)
			{
				if (dim.MeasurementKind == type
					&& dim.QuestionType == QuestionTypes.Discrete
					&& (dim.Visible || dim.CommonLogicValue == CommonLogicValues.Visible)
					&& (skipLockCheck || !dim.Locked || dim.CommonLocked == CommonLock.Locked))
				{
					return dim;
				}
			}

			return null;
		}

		/// <summary>
		/// Keeps the answers that are visible, not blank and not negative, and drops the one whose
		/// backend name matches the configured custom width or height name, compared in lower case.
		/// The order of dim.Answers is preserved.
		/// </summary>
		private AnswerList GetValidCallSizeAnswers(Dimension dim, ParadigmPlusAppConfig appConfig)
		{
			AnswerList retVal = new AnswerList();

			if (dim != null)
			{
				string name = ((dim.MeasurementKind == MeasurementTypes.Height_Dim)
				   ? appConfig.CustomDimensionNameHeight : appConfig.CustomDimensionNameWidth).ToLower();

				foreach (Answer ans in dim.Answers)
				{
					if (ans.Visible && !ans.IsBlankAnswer() && ans.FloatValue >= 0 && ans.BackendName.ToLower() != name)
					{
						retVal.Add(ans);
					}
				}
			}

			return retVal;
		}

		/// <summary>
		/// An empty name selects the first answer. Otherwise the search runs from the end, so with
		/// duplicate display names the last match is returned; the comparison is exact and
		/// case-sensitive.
		/// </summary>
		private Answer FindCurrentCallSize(AnswerList answers, string displayName)
		{
			if (string.IsNullOrEmpty(displayName))
			{
				if (answers.Count == 0)
				{
					return null;
				}
				return answers[0];
			}

			for (int i = answers.Count - 1; i >= 0; --i)
			{
				if (answers[i].DisplayName == displayName)
				{
					return answers[i];
				}
			}

			// The displayName is NOT found
			return null;
		}

		/// <summary>
		/// Returns the answer after the last one whose name matches. Example with 24, 30 and 36:
		/// "30" gives 36, "36" gives null, an unknown name gives null and an empty name gives 24.
		/// </summary>
		private Answer FindNextCallSize(AnswerList answers, string displayName)
		{
			if (string.IsNullOrEmpty(displayName))
			{
				if (answers.Count == 0)
				{
					return null;
				}
				return answers[0];
			}

			for (int i = answers.Count - 1; i >= 0; --i)
			{
				if (answers[i].DisplayName == displayName)
				{
					if (i + 1 < answers.Count)
					{
						return answers[i + 1];
					}
					return null;
				}
			}

			// The displayName is NOT found
			return null;
		}

		/// <summary>
		/// A question qualifies when it is discrete or blankable discrete, blank, visible and
		/// unlocked or common-locked. Its default answer is preferred, otherwise its first visible
		/// non-blank answer. A qualifying question with no usable answer is passed over and the
		/// search continues.
		/// </summary>
		private bool GetAnswerForFirstUnanswered(QuestionList questions, out Question foundQ, out Answer foundA)
		{
			foundA = null;
			foundQ = null;

			foreach (Question q in questions)
			{
				if ((q.QuestionType == QuestionTypes.Discrete || q.QuestionType == QuestionTypes.BlankableDiscrete)
					&& (q.CurrentAnswer == null || q.CurrentAnswer.IsBlankAnswer())
					&& (q.Visible || q.CommonLogicValue == CommonLogicValues.Visible)
					&& (!q.Locked || q.CommonLocked == CommonLock.Locked))
				{
					Answer candidateAnswer = null;

					foreach (Answer a in q.Answers)
					{
						if (a.Visible && !a.IsBlankAnswer())
						{
							if (a.IsDefaultAnswer(q.DefaultAnswer, q.QuestionType))
							{
								candidateAnswer = a;
								break;
							}
							if (candidateAnswer == null)
							{
								candidateAnswer = a;
							}
						}
					}

					if (candidateAnswer != null)
					{
						foundQ = q;
						foundA = candidateAnswer;
						return true;
					}
				}
			}

			return false;
		}

		/// <summary>
		/// Groups are searched in order, and the first group holding a candidate is reported with
		/// it.
		/// </summary>
		private bool GetAnswerForFirstUnanswered(QuestionGroupList groups,
							 out QuestionGroup foundG, out Question foundQ, out Answer foundA)
		{
			foundA = null;
			foundQ = null;
			foundG = null;

			foreach (QuestionGroup group in groups)
			{
				if (GetAnswerForFirstUnanswered(group.Questions, out foundQ, out foundA))
				{
					foundG = group;
					return true;
				}
			}

			return false;
		}

		/// <summary>
		/// Same filter as for questions, but no default is checked: the first visible non-blank
		/// answer is taken.
		/// </summary>
		private bool GetAnswerForFirstUnanswered(DimensionList dimensions,
							 out Dimension foundD, out Answer foundA)
		{
			foundA = null;
			foundD = null;

			foreach (Dimension dim in dimensions)
			{
				if ((dim.QuestionType == QuestionTypes.Discrete || dim.QuestionType == QuestionTypes.BlankableDiscrete)
					&& (dim.CurrentAnswer == null || dim.CurrentAnswer.IsBlankAnswer())
					&& (dim.Visible || dim.CommonLogicValue == CommonLogicValues.Visible)
					&& (!dim.Locked || dim.CommonLocked == CommonLock.Locked))
				{
					Answer candidateAnswer = null;

					foreach (Answer a in dim.Answers)
					{
						if (a.Visible && !a.IsBlankAnswer())
						{
							candidateAnswer = a;
							break;
						}
					}

					if (candidateAnswer != null)
					{
						foundD = dim;
						foundA = candidateAnswer;
						return true;
					}
				}
			}

			return false;
		}

		/// <summary>
		/// Depth first: the window's own groups come before any sub-unit, and sub-units are
		/// searched recursively in order.
		/// </summary>
		private bool GetAnswerForFirstUnanswered(AWindow window,
							 out AWindow foundW,
							 out QuestionGroup foundG, out Question foundQ, out Answer foundA)
		{
			foundA = null;
			foundQ = null;
			foundG = null;
			foundW = null;

			if (GetAnswerForFirstUnanswered(window.QuestionGroups, out foundG, out foundQ, out foundA))
			{
				foundW = window;
				return true;
			}

			foreach (AWindow sub in window.SubUnits)
			{
				if (GetAnswerForFirstUnanswered(sub, out foundW, out foundG, out foundQ, out foundA))
				{
					return true;
				}
			}

			return false;
		}

		/// <summary>
		/// Same depth-first order as the question search, applied to dimensions.
		/// </summary>
		private bool GetAnswerForFirstUnanswered(AWindow window, out AWindow foundW,
							 out Dimension foundD, out Answer foundA)
		{
			foundA = null;
			foundD = null;
			foundW = null;

			if (GetAnswerForFirstUnanswered(window.Dimensions, out foundD, out foundA))
			{
				foundW = window;
				return true;
			}

			foreach (AWindow sub in window.SubUnits)
			{
				if (GetAnswerForFirstUnanswered(sub, out foundW, out foundD, out foundA))
				{
					return true;
				}
			}

			return false;
		}

		public void RunUpdateTheWorld(AWindowGroup windowgroup, bool lookAtWrapUnitSeparate, bool resetGrilleTruncation, bool runFillWindowsForAllWS, bool calcLimitations)
		{
			BusinessLogicQandA.RunUpdateTheWorld(windowgroup, lookAtWrapUnitSeparate, resetGrilleTruncation, runFillWindowsForAllWS, calcLimitations);
		}

		public TormeVex.WebConfiguratorContext WebContext { get; set; }

		/// <summary>
		/// Reads through the current oDA, which follows brand switches.
		/// </summary>
		public ParadigmPlusAppConfig PPAppConfig
		{
			get { return oDA.ParadigmPlusAppConfig; }
		}

		#region New Start Methods

		/// <summary>
		/// Switches brand only when brandID differs, then reloads the brand configuration. Every
		/// layout answer whose FloatValue equals numberWide is set without breaking, so the last
		/// match wins and no match leaves the answer unchanged. The windowset is added to the
		/// existing group or to a new one, laid out and filled, and the group becomes windowgroup.
		/// </summary>
		public void CreateWindowGroupFromWSID(int WSID, int numberWide, int brandID)
		{
			if (m_iCurrentBrandID != brandID)
			{
				SwitchCurrentBrand(m_dctDataAccess.All[brandID]);
			}

			oDA.LoadBrandConfigurationFile();

			AWindowset ws = (AWindowset)oDA.GetWindowSet(WSID, false);

			AWindowGroup oWG = (AWindowGroup)GetWindowGroup();
			if (oWG == null)
			{
				oWG = new WindowGroup(oDA, null);
			}

			foreach (Answer a in ws.LayoutQuestions[0].Answers)
			{
				if (a.FloatValue == numberWide)
				{
					ws.LayoutQuestions[0].SetCurrentAnswerAndAnsweredBy(a, AnsweredBy.SystemCommonLogic);
				}
			}

			oWG.WindowSets.Add(ws);
			oWG.Quantity = 1;

			ws.ApplyLayoutChangesWrap();
			ws.FillWindowsWrap();

			Interrogator2Q.UpdateLegacyCommonStructures(oWG, false, true);

			windowgroup = oWG;
		}

		/// <summary>
		/// The unit configuration text is converted with update-the-world on and the given ID-reset
		/// flag, and the result replaces windowgroup.
		/// </summary>
		public void LoadWindowGroupFromUnitConfiguration(string unitConfiguration, int brandID, bool resetLineIDs)
		{
			if (m_iCurrentBrandID != brandID)
			{
				SwitchCurrentBrand(m_dctDataAccess.All[brandID]);
			}

			oDA.LoadBrandConfigurationFile();

			Convertor oCon = GetConvertor();

			ConvertLIMToWGParams oParams = new ConvertLIMToWGParams()
			   {
				   DataAccess = oDA,
				   ScreensRequired = bScreensRequired,
                    ParentConfiguratorType = ParentConfiguratorType,
                    UpdateTheWorld = true,
				   ResetIDs = resetLineIDs
			   };

			windowgroup = oCon.ConvertConfigToWG(unitConfiguration, oParams);
			Interrogator2Q.UpdateLegacyCommonStructures(windowgroup, false, true);
		}

		public TreeNodeList GetProductTree(string token, bool LoadWindowsetsIntoTree, bool PruneTreeNodesWithoutWindowsets)
		{
			// A new business-logic object is built on every call, over all brands' data access and
			// the current brand's configuration.
			ItemBusinessLogic businessLogic = new ItemBusinessLogic(m_dctDataAccess, oDA.ParadigmPlusAppConfig, null);
			TreeNodeList assemblies = businessLogic.GetProductTree(token, LoadWindowsetsIntoTree, PruneTreeNodesWithoutWindowsets, true, null, false, false, 0);
			return assemblies;
		}

		/// <summary>
		/// The windowset is added to the current group, which is stored as windowgroup. This gives
		/// SelectProduct, which reads windowgroup.WindowSets[0], a windowset to work on.
		/// </summary>
		public QuestionList GetLayoutQuestions(int windowSetID)
		{
			AWindowGroup oWG = (AWindowGroup)GetWindowGroup();
			AWindowset windowset = (AWindowset)oDA.GetWindowSet(windowSetID, false);
			oWG.WindowSets.Add(windowset);

			windowgroup = oWG;

			return windowset.LayoutQuestions;
		}

		/// <summary>
		/// Runs the add logic with the first windowset of windowgroup, into the current group or a
		/// new one when none exists. It then validates mulls, draws and applies grilles, refreshes
		/// the legacy structures and mull groups, and stores the result.
		/// </summary>
		public void SelectProduct()
		{
			AddFormBusinessLogic busLogic = new AddFormBusinessLogic(m_dctDataAccess, m_ConfigAppObject, false);
			AWindowGroup oWG = (AWindowGroup)GetWindowGroup();
			bool error = false;

			if (oWG == null)
			{
				oWG = new WindowGroup(oDA, null);
			}
			busLogic.RunLogicForWindowSetAdd(out _, ref oWG, windowgroup.WindowSets[0], EUnitType.WindowCall,
											 new Standard(), Guid.Empty, null);
			busLogic.PerformMullValidation(oWG, windowgroup.WindowSets[0]);
			oWG.DrawMe();
			oWG.GrilleEngine.SetupSteps();
			oWG.GrilleEngine.ApplyGrilles();
			oWG.LoadGrillesTruncations(true);

			Interrogator2Q.UpdateLegacyCommonStructures(oWG, false, true);
			oWG.CalcMullWindowGroups(false);

			windowgroup = oWG;
		}

		public DimensionList GenerateTipToTipDimensions(AWindowset windowSet)
		{
			DimensionList dims;

			// Tip-to-tip dimensions need a current group with exactly one windowset and a visible
			// tip-to-tip type other than none, with nothing aligned with mulls.
			bool canSupportTipToTipDims = windowgroup != null &&
										  windowSet.TipToTipType != TipToTipTypes.NoTipToTip &&
										  windowgroup.WindowSets.Count == 1 &&
										  windowSet.TipToTipVisible &&
										  !windowSet.HasAlignedWithMulls();

			if (canSupportTipToTipDims)
			{
				dims = UpdateTipToTipDimensions(windowSet, windowSet.TipToTipType, false);
			}
			else if (windowSet.TipToTipType != TipToTipTypes.FrameToFrame && windowSet.ParadigmPlusAppConfig.AlwaysShowRODimensions)
			{
				dims = UpdateTipToTipDimensions(windowSet, TipToTipTypes.FrameToFrame, true);
			}
			else
			{
				dims = new DimensionList();
			}

			return dims;
		}

		#endregion New Start Methods

		#endregion Methods

		#endregion Public
	}
}
