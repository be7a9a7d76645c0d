/*
 * Combines the selected mulls of a window group into one set of shared answers, and writes a
 * chosen answer back to each of them. CreateMullHelpers builds one MullHelper per mull at the same
 * index. The Get and Common methods fold across those helpers to work out the common type, option,
 * value, mirror answer and allowed choices, marking disagreement with AnswersDiffer values or the
 * NUMERIC_ANSWERS_DIFFER sentinel. The Handle methods apply an answer to the unlocked mulls
 * through their helpers and skip mulls already reached through a mirror group. The type, option,
 * value and mirror handlers refill affected windowsets only after every mull is updated, and only
 * when no newly stacked windowset is passed.
 */
using System;
using System.Collections.Generic;
using WeltaRia.BusinessLogic.Resources;

using WeltaRia.PhysicalModel;
using TormeVex;

using WeltaRia.DataAccessInterfaces;
using WeltaRia.DataAccessInterfaces.PhysicalModel;
using WeltaRia.DataAccessInterfaces.PhysicalModel.Mull;
using WeltaRia.DataAccessInterfaces.AppConfig;
using ZALDETIA.PKError;

namespace WeltaRia.BusinessLogic
{
    public class BusinessLogicMulls
    {
        /// <summary>
        /// Sentinel that GetCommonMullAnswers stores in CurrentFloatValue once any mull's Value
        /// lies outside the tolerance of the first mull's Value. A mull whose real Value equals
        /// this number could not be told apart from disagreement.
        /// </summary>
        public const float NUMERIC_ANSWERS_DIFFER = -666.666f;
        public static readonly System.Guid MULLTYPE_QUESTION_ID = new System.Guid("3CB393D0-C6CE-4621-8144-1EC2A3CF9275");
        public static readonly System.Guid MULLOPTION_QUESTION_ID = new System.Guid("9E311D98-E998-4c1e-81D2-0BED06C3F068");
        public static readonly System.Guid MULLVALUE_QUESTION_ID = new System.Guid("2F906227-FBF4-4308-8D34-27F8409AFEED");
        public static readonly System.Guid CUSTOMMULLVALUE_QUESTION_ID = new System.Guid("563A35B7-2FCD-4bb3-A4B2-DD2782B586B3");
        public static readonly System.Guid MULLMIRROR_QUESTION_ID = new System.Guid("4F8565BB-17FD-48b0-8CF5-8812F77D7EB3");
        /// <summary>
        /// HandleStandardValueChange compares answerID with this ID to decide whether to switch
        /// mulls to custom values. For this ID it does not look the answer up in a mull's Answers.
        /// </summary>
        public static readonly Guid CUSTOMMULLVALUE_ANSWER_ID = new System.Guid("DB7C0D01-85A0-49f8-9580-61CF8CC91FE6");
        /// <summary>
        /// These static readonly strings are read from the resource class once, when the type is
        /// initialized. Later lookups reuse those first values.
        /// </summary>
        public static readonly string CUSTOMMULLVALUE_ANSWER_DISPNAME = Strings.CustomMullValueAnswerDispName;
        public static readonly string MIRROR_YES_DISPLAYNAME = Strings.Yes;
        public static readonly string MIRROR_NO_DISPLAYNAME = Strings.No;
        /// <summary>
        /// This field is not readonly, so any assignment to it changes what GetMirrorQuestionValues
        /// returns for mixed answers. GetDisplayName reads Strings.AnswersDiffer directly and is
        /// not affected.
        /// </summary>
        public static string ANSWERS_DIFFER = Strings.AnswersDiffer;

        /// <summary>
        /// The private constructor stops instances from being created; every member is static.
        /// </summary>
        private BusinessLogicMulls()
        {
        }

        /// <summary>
        /// Only MullOrientations.Horizontal selects the height question names. Every other
        /// orientation value falls to the width names.
        /// </summary>
        public static void GetQuestionNames(MullOrientations Orientation, out string standardQuestion, out string customQuestion, ParadigmPlusAppConfig ConfiguratorConfig)
        {
            if (Orientation == MullOrientations.Horizontal)
            {
                standardQuestion = ConfiguratorConfig.MullHeightQuestionName;
                customQuestion = ConfiguratorConfig.MullCustomHeightQuestionName;
            }
            else
            {
                standardQuestion = ConfiguratorConfig.MullWidthQuestionName;
                customQuestion = ConfiguratorConfig.MullCustomWidthQuestionName;
            }
        }

        /// <summary>
        /// The helper at index i wraps mulls[i], and all helpers share the same group and newly
        /// stacked windowset. GetCommonMullAnswers and the second CalculateAllLock overload rely on
        /// this index match between mulls and helpers.
        /// </summary>
        public static MullHelper[] CreateMullHelpers(MullList mulls, AWindowset newlyStackedWS, AWindowGroup WindowGroup)
        {
            MullHelper[] mullHelpers = new MullHelper[mulls.Count];
            for (int i = 0; i < mulls.Count; i++)
            {
                mullHelpers[i] = new MullHelper(mulls[i], WindowGroup, newlyStackedWS);
            }
            return mullHelpers;
        }

        public static void GetMirrorQuestionValues(CommonMirrorAnswer CurrentAnswer, out string question, out string answer, ParadigmPlusAppConfig ConfiguratorConfig)
        {
            question = ConfiguratorConfig.MullMirrorQuestionName;
            answer = string.Empty;

            // NotSet, AnswersDiffer and any other value fall to the default. So only a definite
            // Yes or No shows a yes/no label, and everything else shows the mixed-answers text.
            switch (CurrentAnswer)
            {
                case CommonMirrorAnswer.No:
                    answer = MIRROR_NO_DISPLAYNAME;
                    break;
                case CommonMirrorAnswer.Yes:
                    answer = MIRROR_YES_DISPLAYNAME;
                    break;
                default:
                    answer = ANSWERS_DIFFER;
                    break;
            }
        }

        /// <summary>
        /// The check runs only when all three hold: exactly one helper, a V1 start-Y calculation
        /// and ensureValid set. In every other case the method returns true without checking
        /// anything.
        /// </summary>
        public static bool ValidateMulls(bool ensureValid, AWindowGroup WindowGroup, MullHelper[] mullHelpers, AnsweredBy answeredBy)
        {
            if (mullHelpers.Length == 1 &&
                WindowGroup.CalculateStartYsVersion == CalculateStartYsVersions.V1 &&
                ensureValid)
            {
                if (mullHelpers[0].EnsureValid(false, answeredBy) == false)
                {
                    return false;
                }
            }
            return true;
        }

        public static bool CalculateAllLock(MullList Mulls, AWindowGroup WindowGroup, bool IgnoreStackingLock)
        {
            bool alllock = true;
            for (int i = 0; i < Mulls.Count; i++)
            {
                // Because && short-circuits, IsMullLocked is no longer called once one mull is
                // found unlocked. An empty list gives true.
                alllock = alllock && MullHelper.IsMullLocked(Mulls[i], WindowGroup, IgnoreStackingLock);
            }
            return alllock;
        }

        /// <summary>
        /// The loop runs to Mulls.Count but indexes mullHelpers, so mullHelpers must hold at least
        /// as many entries, in the same order. Lock checks stop after the first unlocked helper.
        /// </summary>
        public static bool CalculateAllLock(MullList Mulls, bool IgnoreStackingLock, MullHelper[] mullHelpers)
        {
            bool alllock = true;
            for (int i = 0; i < Mulls.Count; i++)
            {
                alllock = alllock && mullHelpers[i].IsMullLocked(IgnoreStackingLock);
            }
            return alllock;
        }

        /// <summary>
        /// Both out values stay null and the result is false unless the extended mull structure is
        /// enabled and the current type is not Aligned. A type of AnswersDiffer passes this test.
        /// </summary>
        public static bool AddMullOptions(out MullOption oCurrentOption, out List<MullOption> lAllowedOptions, MullTypes eCurrentType, MullHelper[] mullHelpers, ParadigmPlusAppConfig ConfiguratorConfig)
        {
            oCurrentOption = null;
            lAllowedOptions = null;

            if (ConfiguratorConfig.UseExtendedMullDatabaseStructure && eCurrentType != MullTypes.Aligned)
            {
                lAllowedOptions = GetCommonMullOptions(out oCurrentOption, mullHelpers);
                return true;
            }
            return false;
        }

        public static ExtensibleMullQuestionList GetCommonQuestionsForExtensibleMulls(MullList mulls, bool ShowQuestionsEvenIfNotCommon, Dictionary<ExtensibleMullQuestion, WeltaRia.CommonQAManagement.AffectedMullQuestionList> AffectedMulls, AWindowGroup WindowGroup)
        {
            // A new interrogator is built for the group on each call. The common questions are
            // produced through the IInterrogator2Q interface.
            CommonQAManagement.Interrogator2Q interrogator2Q = new WeltaRia.CommonQAManagement.Interrogator2Q(WindowGroup);

            return ((CommonQAManagement.IInterrogator2Q)interrogator2Q).MakeCommonMullQuestions(mulls, ShowQuestionsEvenIfNotCommon, AffectedMulls);
        }

        /// <summary>
        /// Returns true if at least one helper allows a user answer. AllMirrorLocked stays true
        /// only while each mull is in a mirror group or forbids a user answer. With an empty array
        /// the result is false, AllMirrorLocked is true and eMirrorAnswer is NotSet.
        /// </summary>
        public static bool AddMirrorMullQuestion(out CommonMirrorAnswer eMirrorAnswer, out bool AllMirrorLocked, MullHelper[] mullHelpers)
        {
            bool mirrorArbitrary = false;
            AllMirrorLocked = true;

            eMirrorAnswer = CommonMirrorAnswer.NotSet;
            for (int i = 0; i < mullHelpers.Length; i++)
            {
                bool inMirrorGroup;
                bool allowUserAnswer;
                bool userAnswer = mullHelpers[i].GetMirrorSettings(out inMirrorGroup, out allowUserAnswer);

                mirrorArbitrary |= allowUserAnswer;
                AllMirrorLocked = AllMirrorLocked && (inMirrorGroup || !allowUserAnswer);
                // The first helper sets Yes or No, and a later opposite answer turns the result
                // into AnswersDiffer. AnswersDiffer has no case here, so once reached it stays.
                // Example: answers true, false, true give Yes, then AnswersDiffer, then still
                // AnswersDiffer.
                switch (eMirrorAnswer)
                {
                    case CommonMirrorAnswer.NotSet:
                        eMirrorAnswer = userAnswer ? CommonMirrorAnswer.Yes : CommonMirrorAnswer.No;
                        break;
                    case CommonMirrorAnswer.No:
                        if (userAnswer)
                        {
                            eMirrorAnswer = CommonMirrorAnswer.AnswersDiffer;
                        }
                        break;
                    case CommonMirrorAnswer.Yes:
                        if (!userAnswer)
                        {
                            eMirrorAnswer = CommonMirrorAnswer.AnswersDiffer;
                        }
                        break;
                }
            }

            return mirrorArbitrary;
        }

        /// <summary>
        /// mullHelpers must not be empty, since index 0 is read first.
        /// </summary>
        public static MullTypes GetMullType(out MullTypeList lTypesAllowedForAll, MullHelper[] mullHelpers)
        {
            lTypesAllowedForAll = mullHelpers[0].GetAllowedMullTypes();

            MullTypes eAnswer = mullHelpers[0].Mull.MullType;
            for (int i = 1; i < mullHelpers.Length; i++)
            {
                // lTypesAllowedForAll starts as the first helper's list and is cut to the types
                // that each later helper also allows. The returned type becomes AnswersDiffer as
                // soon as one mull's type differs from the first mull's type.
                lTypesAllowedForAll.RemoveAllExcept(mullHelpers[i].GetAllowedMullTypes());
                if (mullHelpers[i].Mull.MullType != eAnswer)
                {
                    eAnswer = MullTypes.AnswersDiffer;
                }
            }

            return eAnswer;
        }

        /// <summary>
        /// Returns false only when some windowset has part, but not all, of its mulls in the
        /// selection. Windowsets with none selected or all selected pass, and a windowset with no
        /// mulls counts as not selected.
        /// </summary>
        public static bool AllMullsInWindowsetSelected(MullList mulls, AWindowGroup WindowGroup)
        {
            bool allselected = true;
            foreach (AWindowset ws in WindowGroup.WindowSets)
            {
                bool wsselected = false;
                bool wsallselected = true;
                foreach (Mull mull in ws.mulls)
                {
                    bool isselected = mulls.Contains(mull);
                    wsallselected &= isselected;
                    wsselected |= isselected;
                }

                // Example: a windowset holding mulls A and B, with only A selected, sets
                // wsselected true and wsallselected false. The method then stops and returns
                // false.
                if (wsselected && !wsallselected)
                {
                    allselected = false;
                    break;
                }
            }

            return allselected;
        }

        /// <summary>
        /// mullHelpers must not be empty. The first helper's allowed list is pruned in place and
        /// returned.
        /// </summary>
        public static List<MullOption> GetCommonMullOptions(out MullOption CurrentOption, MullHelper[] mullHelpers)
        {
            List<MullOption> lAllowedOptions = mullHelpers[0].GetAllowedMullOptions();
            CurrentOption = mullHelpers[0].Mull.SelectedMullOption;
            for (int i = 1; i < mullHelpers.Length; i++)
            {
                // CurrentOption becomes null as soon as one mull has no option or has an option
                // with a different BackendName. After that the comparison is skipped for the
                // remaining mulls.
                if (CurrentOption != null)
                {
                    if (mullHelpers[i].Mull.SelectedMullOption == null)
                    {
                        CurrentOption = null;
                    }
                    else
                    {
                        if (CurrentOption.BackendName != mullHelpers[i].Mull.SelectedMullOption.BackendName)
                        {
                            CurrentOption = null;
                        }
                    }
                }
                List<MullOption> laoAllowed = mullHelpers[i].GetAllowedMullOptions();
                // The loop walks backwards so that RemoveAt does not shift entries that are still
                // to be checked. Options match by BackendName alone. Example: {A,B,C} and {B,C,D}
                // leave {B,C}.
                for (int j = lAllowedOptions.Count - 1; j >= 0; j--)
                {
                    string bName = lAllowedOptions[j].BackendName;
                    bool bFound = false;
                    foreach(MullOption mo in laoAllowed)
                    {
                        if (mo.BackendName == bName)
                        {
                            bFound = true;
                            break;
                        }
                    }

                    if (!bFound)
                    {
                        lAllowedOptions.RemoveAt(j);
                    }
                }
            }
            return lAllowedOptions;
        }

        /// <summary>
        /// mulls and mullHelpers must be parallel: index i of each has to refer to the same mull,
        /// and both must be non-empty. The values come from mulls, while the allowed answers come
        /// from the helpers.
        /// </summary>
        public static AnswerList GetCommonMullAnswers(MullList mulls, out bool CurrentAnswerIsCustom, out MullAnswer CurrentAnswer, out float CurrentFloatValue, MullHelper[] mullHelpers)
        {
            // A mull with no CurrentAnswer counts as custom. CurrentAnswerIsCustom ends true only
            // if every mull is custom or unanswered.
            CurrentAnswerIsCustom = mulls[0].IsCustom || mulls[0].CurrentAnswer == null;
            CurrentAnswer = (MullAnswer)mulls[0].CurrentAnswer;
            CurrentFloatValue = mulls[0].Value;

            AnswerList lAllowedAnswers = mullHelpers[0].GetAllowedValueAnswers();
            for (int i = 1; i < mullHelpers.Length; i++)
            {
                bool anscustom = mulls[i].IsCustom || mulls[i].CurrentAnswer == null;
                CurrentAnswerIsCustom &= anscustom;

                if (CurrentAnswer != null)
                {
                    if (mulls[i].CurrentAnswer == null)
                    {
                        CurrentAnswer = null;
                    }
                    else
                    {
                        if (!MullAnswer.SameTypeAndName(CurrentAnswer, (MullAnswer)mulls[i].CurrentAnswer))
                        {
                            CurrentAnswer = null;
                        }
                    }
                }

                // Every mull is compared with the first mull's Value, using the first mull's
                // tolerance. Example: values 10.0 and 10.05 with tolerance 0.1 keep 10.0, and a
                // third value of 10.2 switches to the sentinel. Once set, the sentinel stays and
                // further comparisons are skipped.
                if (CurrentFloatValue != BusinessLogicMulls.NUMERIC_ANSWERS_DIFFER &&
                    System.Math.Abs(mulls[i].Value - CurrentFloatValue) > mulls[0].CompareValueTolerance)
                {
                    CurrentFloatValue = BusinessLogicMulls.NUMERIC_ANSWERS_DIFFER;
                }

                AnswerList laoAllowed = mullHelpers[i].GetAllowedValueAnswers();
                // An answer stays in the list only if this helper's list holds an answer with the
                // same mullType and BackendName. The loop walks backwards so that removal is safe.
                for (int j = lAllowedAnswers.Count - 1; j >= 0; j--)
                {
                    MullAnswer ansMull = (MullAnswer)lAllowedAnswers[j];
                    if (laoAllowed.FindByMullTypeBackendName(ansMull.mullType, ansMull.BackendName) == null)
                    {
                        lAllowedAnswers.RemoveAt(j);
                    }
                }
            }
            return lAllowedAnswers;
        }

        /// <summary>
        /// When alternate values are disabled, the result is an empty string and aAdditional is
        /// null. A list of exactly one mull uses the single-mull lookups. Any other count,
        /// including zero, uses the common lookups. A null Question selects the value attributes
        /// instead of the question attributes.
        /// </summary>
        public static string GetAlternateAttributes(ExtensibleMullQuestion Question, string attribute, MullList mulls, out AdditionalAttribute[] aAdditional, AWindowGroup WindowGroup, ParadigmPlusAppConfig ConfiguratorConfig)
        {
            string ret = string.Empty;
            aAdditional = null;

            if (ConfiguratorConfig.AlternateValuesEnabled)
            {
                if (mulls.Count == 1)
                {
                    if (Question == null)
                    {
                        ret = WindowGroup.LibraryObject.GetMullValueAttributeValue(attribute, mulls[0]);
                        aAdditional = WindowGroup.LibraryObject.GetMullValueAdditionalAttributes(mulls[0]);
                    }
                    else
                    {
                        ret = WindowGroup.LibraryObject.GetMullQuestionAttributeValue(attribute, mulls[0], Question);
                        aAdditional = WindowGroup.LibraryObject.GetMullQuestionAdditionalAttributes(mulls[0], Question);
                    }
                }
                else
                {
                    if (Question == null)
                    {
                        ret = WindowGroup.LibraryObject.GetMullCommonValueAttributeValue(attribute, mulls);
                        aAdditional = WindowGroup.LibraryObject.GetMullCommonValueAdditionalAttributes(mulls);
                    }
                    else
                    {
                        ret = WindowGroup.LibraryObject.GetMullCommonQuestionAttributeValue(attribute, mulls, Question);
                        aAdditional = WindowGroup.LibraryObject.GetMullCommonQuestionAdditionalAttributes(mulls, Question);
                    }
                }
            }

            return ret;
        }

        /// <summary>
        /// Each unlocked mull looks the question up by BackendName among the questions of its
        /// selected option. Mulls without that question are passed over. The result is
        /// AnswerRejected only when at least one mull already held the answer and none changed. If
        /// every mull was locked or lacked the question, the result is AnswerApplied.
        /// </summary>
        public static HandleQuestionChangeResult HandleQuestionChange(ExtensibleMullQuestion question, string answer, int answerInt, bool IgnoreStackingLock, bool showExceptions, MullHelper[] mullHelpers, bool ConvertMeasurementValues, TormeVex.ManufacturerMeasurementTypes BackendMeasurementType, TormeVex.ManufacturerMeasurementTypes DisplayMeasurementType, AnsweredBy answeredBy)
        {
            bool anyChanged = false;
            bool anySame = false;
            if (question.QuestionType == QuestionTypes.FreeNumeric)
            {
                if (answer != null)
                {
                    float newAnswer;
                    // Unlike HandleCustomValueChange, the unit-conversion flag comes from the
                    // question. Text that cannot be parsed rejects the change before any mull is
                    // touched.
                    if (CommonFunctions.TryParseFreeNumeric(out newAnswer, answer, question.UOMConversion, ConvertMeasurementValues, DisplayMeasurementType, BackendMeasurementType))
                    {
                        foreach(MullHelper mH in mullHelpers)
                        {
                            if (!mH.IsMullLocked(IgnoreStackingLock))
                            {
                                // FreeNumeric values are compared with exact float equality here,
                                // not with the CompareValueTolerance used by GetCommonMullAnswers.
                                ExtensibleMullQuestion tmpquestion = mH.Mull.QuestionsForSelectedOption[question.BackendName];
                                if (tmpquestion != null)
                                {
                                    // A joint that already holds exactly this float value is
                                    // skipped. The change is rejected only when no joint was
                                    // changed.
                                    if (tmpquestion.CurrentFloatValue == newAnswer)
                                    {
                                        anySame = true;
                                        continue;
                                    }

                                    try
                                    {
                                        mH.TrackMullQuestionChange(tmpquestion, newAnswer, answeredBy);
                                        anyChanged = true;
                                    }
                                    catch (Exception ex)
                                    {
                                        // When showExceptions is false, the exception is swallowed
                                        // and anyChanged is not set for this mull. So a failure on
                                        // every mull that needed a change, plus one mull already
                                        // holding the value, gives AnswerRejected.
                                        if (showExceptions)
                                        {
                                            clsPKError.HandleError(ex);
                                            throw;
                                        }
                                    }
                                }
                            }
                        }
                        return (anySame && !anyChanged) ? HandleQuestionChangeResult.AnswerRejected : HandleQuestionChangeResult.AnswerApplied;
                    }
                    // Reached when the text does not parse. A null answer for FreeNumeric or
                    // FreeText skips its branch and ends in the final AnswerRejected.
                    return HandleQuestionChangeResult.AnswerRejected;
                }
            }
            else if (question.QuestionType == QuestionTypes.FreeText)
            {
                if (answer != null)
                {
                    foreach(MullHelper mH in mullHelpers)
                    {
                        if (!mH.IsMullLocked(IgnoreStackingLock))
                        {
                            ExtensibleMullQuestion tmpquestion = mH.Mull.QuestionsForSelectedOption[question.BackendName];
                            if (tmpquestion != null)
                            {
                                if (tmpquestion.CurrentStringValue == answer)
                                {
                                    anySame = true;
                                    continue;
                                }

                                try
                                {
                                    mH.TrackMullQuestionChange(tmpquestion, answer, answeredBy);
                                    anyChanged = true;
                                }
                                catch (Exception ex)
                                {
                                    if (showExceptions)
                                    {
                                        clsPKError.HandleError(ex);
                                        throw;
                                    }
                                }
                            }
                        }
                    }
                    return (anySame && !anyChanged) ? HandleQuestionChangeResult.AnswerRejected : HandleQuestionChangeResult.AnswerApplied;
                }
            }
            else if (question.QuestionType == QuestionTypes.Explicit ||
                     question.QuestionType == QuestionTypes.Implicit)
            {
                // answerType is taken from the passed question by ID and then matched in each mull
                // by BackendName. It must exist, because answerType.BackendName is read for the
                // first unlocked mull that has the question.
                ExtensibleMullAnswer answerType = question.Answers.AnswerWithID(answerInt);
                foreach(MullHelper mH in mullHelpers)
                {
                    if (!mH.IsMullLocked(IgnoreStackingLock))
                    {
                        ExtensibleMullQuestion tmpquestion = mH.Mull.QuestionsForSelectedOption[question.BackendName];
                        if (tmpquestion != null)
                        {
                            ExtensibleMullAnswer tmpAnswerType = tmpquestion.Answers[answerType.BackendName];
                            // Mulls that lack the answer, or where it is hidden, are neither
                            // changed nor counted as holding the same answer.
                            if (tmpAnswerType != null && tmpAnswerType.Visible)
                            {
                                try
                                {
                                    // The current answer is compared by reference with the mull's
                                    // own answer object.
                                    if (tmpquestion.CurrentAnswer == tmpAnswerType)
                                    {
                                        anySame = true;
                                        continue;
                                    }

                                    mH.TrackMullQuestionChange(tmpquestion, tmpAnswerType, answeredBy);
                                    anyChanged = true;
                                }
                                catch (Exception ex)
                                {
                                    if (showExceptions)
                                    {
                                        clsPKError.HandleError(ex);
                                        throw;
                                    }
                                }
                            }
                        }
                    }
                }
                return (anySame && !anyChanged) ? HandleQuestionChangeResult.AnswerRejected : HandleQuestionChangeResult.AnswerApplied;
            }
            // Question types other than FreeNumeric, FreeText, Explicit and Implicit are always
            // rejected.
            return HandleQuestionChangeResult.AnswerRejected;
        }

        /// <summary>
        /// For each unlocked mull whose type differs from answerID, the helper records the type
        /// change and reports whether the mull mirrors others. Mulls already collected from an
        /// earlier helper's mirror group are skipped. The result is always AnswerApplied, even when
        /// nothing changed or errors were swallowed.
        /// </summary>
        public static HandleQuestionChangeResult HandleTypeChange(MullTypes answerID, AWindowset NewlyStackedWS, bool IgnoreStackingLock, bool showExceptions, MullHelper[] mullHelpers, AnsweredBy answeredBy)
        {
            bool handleStackingLocal = NewlyStackedWS != null;
            MullList mullsInMirrorGroup = new MullList();

            WindowSetList AffectedWindowsets = new WindowSetList();

            MullTypes ans = answerID;
            foreach(MullHelper mH in mullHelpers)
            {
                if (mH.Mull.MullType != ans && !mH.IsMullLocked(IgnoreStackingLock))
                {
                    // mullsInMirrorGroup builds up the mulls mirrored with helpers already
                    // processed. A later helper whose mull is in that list is skipped, so only the
                    // first helper met in a mirror group calls TrackMullTypeChange.
                    if (mullsInMirrorGroup[mH.Mull.MullID] == null)
                    {
                        bool inMirrorGroup, allowUserAnswer;
                        bool mirrorAnswer = mH.GetMirrorSettings(out inMirrorGroup, out allowUserAnswer);
                        if (mirrorAnswer)
                        {
                            mullsInMirrorGroup.AddRangeUnique(mH.GetMirroredMulls());
                        }

                        // Windowsets are collected only when NewlyStackedWS is null. The mirror
                        // flag is passed along so the helper can include windowsets of mirrored
                        // mulls.
                        if (!handleStackingLocal)
                        {
                            AffectedWindowsets.AddRange(mH.GetWindowSetsForFillWindows(mirrorAnswer));
                        }

                        try
                        {
                            // This call is made inside the try, so failures are swallowed when
                            // showExceptions is false. The windowsets gathered just above are
                            // still refilled afterwards.
                            mH.TrackMullTypeChange(ans, mirrorAnswer, true, answeredBy);
                        }
                        catch (Exception ex)
                        {
                            if (showExceptions)
                            {
                                clsPKError.HandleError(ex);
                                throw;
                            }
                        }
                    }
                }
            }

            // Refilling waits until every mull is changed, so each windowset is filled from the
            // final state rather than part-way through.
            foreach (AWindowset ws in AffectedWindowsets)
            {
                ws.FillWindowsWrap();
            }

            return HandleQuestionChangeResult.AnswerApplied;
        }

        /// <summary>
        /// Follows the same pattern as HandleTypeChange, but for the selected option. The lock and
        /// mirror-group checks sit together here, and the result is always AnswerApplied.
        /// </summary>
        public static HandleQuestionChangeResult HandleOptionChange(int answerID, AWindowset NewlyStackedWS, bool IgnoreStackingLock, bool showExceptions, MullHelper[] mullHelpers, AnsweredBy answeredBy)
        {
            bool handleStackingLocal = NewlyStackedWS != null;
            MullList mullsInMirrorGroup = new MullList();

            WindowSetList AffectedWindowsets = new WindowSetList();
            int ans = answerID;
            foreach (MullHelper mH in mullHelpers)
            {
                // A mull with no option is always a candidate. Otherwise the option's MullID is
                // compared with answerID to tell whether it already holds the option.
                if (mH.Mull.SelectedMullOption == null || mH.Mull.SelectedMullOption.MullID != ans)
                {
                    if (!mH.IsMullLocked(IgnoreStackingLock) && mullsInMirrorGroup[mH.Mull.MullID] == null)
                    {
                        bool inMirrorGroup, allowUserAnswer;
                        bool mirrorAnswer = mH.GetMirrorSettings(out inMirrorGroup, out allowUserAnswer);
                        if (mirrorAnswer)
                        {
                            mullsInMirrorGroup.AddRangeUnique(mH.GetMirroredMulls());
                        }

                        if (!handleStackingLocal)
                        {
                            AffectedWindowsets.AddRange(mH.GetWindowSetsForFillWindows(mirrorAnswer));
                        }

                        try
                        {
                            mH.TrackMullOptionChange(ans, mirrorAnswer, true, answeredBy);
                        }
                        catch (Exception ex)
                        {
                            if (showExceptions)
                            {
                                clsPKError.HandleError(ex);
                                throw;
                            }
                        }
                    }
                }
            }

            foreach (AWindowset ws in AffectedWindowsets)
            {
                ws.FillWindowsWrap();
            }

            return HandleQuestionChangeResult.AnswerApplied;
        }

        /// <summary>
        /// Three paths depend on answerID. Guid.Empty hands newAnswer to HandleCustomValueChange.
        /// CUSTOMMULLVALUE_ANSWER_ID switches mulls to custom values. Any other ID is a standard
        /// answer looked up on the first mull.
        /// </summary>
        public static HandleQuestionChangeResult HandleStandardValueChange(System.Guid answerID, string newAnswer, AWindowset NewlyStackedWS, bool IgnoreStackingLock, MullList mulls, bool showExceptions, MullHelper[] mullHelpers, bool ConvertMeasurementValues, TormeVex.ManufacturerMeasurementTypes BackendMeasurementType, TormeVex.ManufacturerMeasurementTypes DisplayMeasurementType, AnsweredBy answeredBy)
        {
            if (answerID != Guid.Empty)
            {
                bool handleStackingLocal = NewlyStackedWS != null;
                MullList mullsInMirrorGroup = new MullList();

                WindowSetList AffectedWindowsets = new WindowSetList();
                if (answerID == CUSTOMMULLVALUE_ANSWER_ID)
                {
                    foreach (MullHelper mH in mullHelpers)
                    {
                        // Only unlocked mulls that are not yet custom are switched. Passing null
                        // to TrackMullValueChange is how a custom value is requested.
                        if (!mH.Mull.IsCustom && !mH.IsMullLocked(IgnoreStackingLock))
                        {
                            if (mullsInMirrorGroup[mH.Mull.MullID] == null)
                            {
                                bool inMirrorGroup, allowUserAnswer;
                                bool mirrorAnswer = mH.GetMirrorSettings(out inMirrorGroup, out allowUserAnswer);
                                if (mirrorAnswer)
                                {
                                    mullsInMirrorGroup.AddRangeUnique(mH.GetMirroredMulls());
                                }

                                if (!handleStackingLocal)
                                {
                                    AffectedWindowsets.AddRange(mH.GetWindowSetsForFillWindows(mirrorAnswer));
                                }

                                try
                                {
                                    mH.TrackMullValueChange(null, mirrorAnswer, true, answeredBy);
                                }
                                catch (Exception ex)
                                {
                                    if (showExceptions)
                                    {
                                        clsPKError.HandleError(ex);
                                        throw;
                                    }
                                }
                            }
                        }
                    }

                    foreach (AWindowset ws in AffectedWindowsets)
                    {
                        ws.FillWindowsWrap();
                    }
                    return HandleQuestionChangeResult.AnswerApplied;
                }
                else
                {
                    // The ID is resolved only on the first mull, and each mull then finds its own
                    // answer by its own MullType and the same BackendName. This lets mulls of
                    // different types share one standard value.
                    MullAnswer selectedAnswer = (MullAnswer)mulls[0].Answers[answerID];

                    if (selectedAnswer != null)
                    {
                        foreach (MullHelper mH in mullHelpers)
                        {
                            MullAnswer tmpMullAnswer = mH.Mull.Answers.FindByMullTypeBackendName(mH.Mull.MullType, selectedAnswer.BackendName);
                            // A mull is skipped when its answer is missing, hidden, already
                            // current by reference, or when the mull is locked.
                            if (tmpMullAnswer != null && tmpMullAnswer.Visible &&
                                mH.Mull.CurrentAnswer != tmpMullAnswer &&
                                !mH.IsMullLocked(IgnoreStackingLock))
                            {
                                if (mullsInMirrorGroup[mH.Mull.MullID] == null)
                                {
                                    bool inMirrorGroup, allowUserAnswer;
                                    bool mirrorAnswer = mH.GetMirrorSettings(out inMirrorGroup, out allowUserAnswer);
                                    if (mirrorAnswer)
                                    {
                                        mullsInMirrorGroup.AddRangeUnique(mH.GetMirroredMulls());
                                    }

                                    if (!handleStackingLocal)
                                    {
                                        AffectedWindowsets.AddRange(mH.GetWindowSetsForFillWindows(mirrorAnswer));
                                    }

                                    try
                                    {
                                        mH.TrackMullValueChange(tmpMullAnswer, mirrorAnswer, true, answeredBy);
                                    }
                                    catch (Exception ex)
                                    {
                                        if (showExceptions)
                                        {
                                            clsPKError.HandleError(ex);
                                            throw;
                                        }
                                    }
                                }
                            }
                        }
                        foreach (AWindowset ws in AffectedWindowsets)
                        {
                            ws.FillWindowsWrap();
                        }
                        // AnswerApplied is returned whenever the first mull knows the ID, even if
                        // no mull changed.
                        return HandleQuestionChangeResult.AnswerApplied;
                    }
                }
            }
            else
            {
                return HandleCustomValueChange(newAnswer, mulls, NewlyStackedWS, IgnoreStackingLock, showExceptions, mullHelpers, ConvertMeasurementValues, BackendMeasurementType, DisplayMeasurementType, answeredBy);
            }
            // Reached only when answerID is not found in the first mull's Answers.
            return HandleQuestionChangeResult.AnswerRejected;
        }

        /// <summary>
        /// The text is parsed once, limited by the first loop, and the resulting value is then
        /// written to each mull that qualifies. A null answer or text that cannot be parsed returns
        /// AnswerRejected without touching any mull.
        /// </summary>
        public static HandleQuestionChangeResult HandleCustomValueChange(string newAnswer, MullList mulls, AWindowset NewlyStackedWS, bool IgnoreStackingLock, bool showExceptions, MullHelper[] mullHelpers, bool ConvertMeasurementValues, TormeVex.ManufacturerMeasurementTypes BackendMeasurementType, TormeVex.ManufacturerMeasurementTypes DisplayMeasurementType, AnsweredBy answeredBy)
        {
            if (newAnswer != null)
            {
                float tmpValue;
                // The unit-conversion flag is always true here, unlike the question-specific flag
                // in HandleQuestionChange.
                if (CommonFunctions.TryParseFreeNumeric(out tmpValue, newAnswer, true, ConvertMeasurementValues, DisplayMeasurementType, BackendMeasurementType))
                {
                    // The value is passed through BoundF with each non-Aligned mull's MinValue and
                    // MaxValue in turn. Each call takes the previous result, so one value is used
                    // for all mulls. Aligned mulls add no bounds.
                    foreach (Mull mull in mulls)
                    {
                        if (mull.MullType != MullTypes.Aligned)
                        {
                            tmpValue = TormeVex.GeneralMath.BoundF(tmpValue, mull.MinValue, mull.MaxValue);
                        }
                    }

                    bool handleStackingLocal = NewlyStackedWS != null;
                    MullList mullsInMirrorGroup = new MullList();

                    WindowSetList AffectedWindowsets = new WindowSetList();
                    foreach(MullHelper mH in mullHelpers)
                    {
                        // A mull is skipped when it is already custom with exactly this value,
                        // when it does not allow custom values, when it is locked, or when it was
                        // already reached through a mirror group.
                        if ((!mH.Mull.IsCustom || mH.Mull.Value != tmpValue) && mH.Mull.AllowsCustomValue && !mH.IsMullLocked(IgnoreStackingLock) && mullsInMirrorGroup[mH.Mull.MullID] == null)
                        {
                            bool inMirrorGroup, allowUserAnswer;
                            bool mirrorAnswer = mH.GetMirrorSettings(out inMirrorGroup, out allowUserAnswer);
                            if (mirrorAnswer)
                            {
                                mullsInMirrorGroup.AddRangeUnique(mH.GetMirroredMulls());
                            }

                            if (!handleStackingLocal)
                            {
                                AffectedWindowsets.AddRange(mH.GetWindowSetsForFillWindows(mirrorAnswer));
                            }

                            try
                            {
                                mH.TrackMullValueChange(tmpValue, mirrorAnswer, true, answeredBy);
                            }
                            catch (Exception ex)
                            {
                                if (showExceptions)
                                {
                                    clsPKError.HandleError(ex);
                                    throw;
                                }
                            }
                        }
                    }

                    foreach (AWindowset ws in AffectedWindowsets)
                    {
                        ws.FillWindowsWrap();
                    }

                    return HandleQuestionChangeResult.AnswerApplied;
                }
                return HandleQuestionChangeResult.AnswerRejected;
            }
            return HandleQuestionChangeResult.AnswerRejected;
        }

        /// <summary>
        /// An answerID of 1 means No, and every other ID means Yes. The method always returns
        /// AnswerApplied.
        /// </summary>
        public static HandleQuestionChangeResult HandleMirrorChange(int answerID, AWindowset NewlyStackedWS, bool IgnoreStackingLock, bool showExceptions, MullHelper[] mullHelpers, AnsweredBy answeredBy)
        {
            MirrorMullTypes newAnswer;
            if (answerID == 1)
            {
                newAnswer = MirrorMullTypes.No;
            }
            else
            {
                newAnswer = MirrorMullTypes.Yes;
            }

            bool handleStackingLocal = NewlyStackedWS != null;
            MullList alreadyHandledMirror = new MullList();

            WindowSetList AffectedWindowsets = new WindowSetList();
            foreach (MullHelper mH in mullHelpers)
            {
                // alreadyHandledMirror is filled only on a Yes answer. With No, every qualifying
                // helper is processed on its own.
                if (mH.Mull.MirrorUserAnswer != newAnswer && !mH.IsMullLocked(IgnoreStackingLock))
                {
                    if (alreadyHandledMirror[mH.Mull.MullID] == null)
                    {
                        bool inMirrorGroup, allowUserAnswer;
                        bool mirrorAnswer = mH.GetMirrorSettings(out inMirrorGroup, out allowUserAnswer);
                        // Only mulls outside a mirror group that allow a user answer take the
                        // change. For other mulls the user answer is not applied.
                        if (!inMirrorGroup)
                        {
                            if (allowUserAnswer)
                            {
                                // This call sits outside the try, so its exceptions propagate
                                // whatever showExceptions says. For No, nothing beyond this call
                                // happens, and no windowsets are refilled.
                                mH.ApplyMirrorUserAnswer(newAnswer, answeredBy);
                                if (newAnswer == MirrorMullTypes.Yes)
                                {
                                    alreadyHandledMirror.AddRangeUnique(mH.GetMirroredMulls());

                                    if (!handleStackingLocal)
                                    {
                                        AffectedWindowsets.AddRange(mH.GetWindowSetsForFillWindows(true));
                                    }

                                    try
                                    {
                                        // Mirroring is applied only after the mirrored mulls are
                                        // recorded. Those mulls are then skipped by later
                                        // iterations.
                                        mH.ApplyMirroring(true);
                                    }
                                    catch (Exception ex)
                                    {
                                        if (showExceptions)
                                        {
                                            clsPKError.HandleError(ex);
                                            throw;
                                        }
                                    }
                                }
                            }
                        }
                    }
                }
            }
            // As in the other handlers, refilling comes after all mirror changes and only when no
            // newly stacked windowset was given.
            foreach (AWindowset ws in AffectedWindowsets)
            {
                ws.FillWindowsWrap();
            }

            return HandleQuestionChangeResult.AnswerApplied;
        }

        public static string GetDisplayName(MullTypes Type, ParadigmPlusAppConfig ConfiguratorConfig)
        {
            // Any negative enum value shows the mixed-answers text from the resources, not the
            // ANSWERS_DIFFER field.
            if ((int)Type < 0) return Resources.Strings.AnswersDiffer;
            string ret;
            switch (Type)
            {
                case MullTypes.Aligned:
                    ret = ConfiguratorConfig.AlignedWithMullName;
                    break;
                case MullTypes.Common:
                    ret = ConfiguratorConfig.CommonMullName;
                    break;
                case MullTypes.Factory:
                    ret = ConfiguratorConfig.FactoryMullName;
                    break;
                case MullTypes.Field:
                    ret = ConfiguratorConfig.FieldMullName;
                    break;
                default:
                    // Types with no configured name fall back to the enum member's own name.
                    ret = Type.ToString();
                    break;
            }

            return ret;
        }
    }
}
