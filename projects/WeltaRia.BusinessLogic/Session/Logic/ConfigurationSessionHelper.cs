using System;
using System.Collections.Generic;
using System.Linq;
using TormeVex;
using WeltaRia.Data;
using TormeVex.PerformanceData;
using TormeVex.Quotation;

namespace WeltaRia.BusinessLogic
{
    /// <summary>The configuration session's shared steps: starting, numbering and finishing its lines.</summary>
    public static partial class ConfigurationSessionHelper
    {
        /// <summary>
        /// The number of the line that follows the session's last finished line: its number plus the
        /// quote's line number step (a copy's clone numbers its own sub lines from it).
        /// </summary>
        public static int GetBaseNumberForNewLine(ConfigurationSessionParameters configInfo)
        {
            var lines = configInfo.OutputLineItemMasters;
            return lines[lines.Count - 1].Number + clsQuotation.LineNumberSeed;
        }

        /// <summary>The text shown above the configuration: the quote's name; a subconfigurator shows none of its own.</summary>
        public static string GetTopInfoForConfiguration(bool inSubconfigurator, ConfigurationSessionParameters configInfo, ConfigurationSessionContexts context)
        {
            if (inSubconfigurator || configInfo.Quote == null)
            {
                return string.Empty;
            }

            return configInfo.Quote.QuotationName ?? string.Empty;
        }

        /// <summary>
        /// The line the session configures: a subconfigurator's main line, the edited line, or a
        /// new line numbered after the session's last finished line (the quote's next number at
        /// first). Its booking and special order state come from SetNextLIM.
        /// </summary>
        public static clsLineItemMaster InitializeNextLIM(SubsessionContextInformation subconfiguratorContext, ConfigurationSessionContexts context,
            ConfigurationSessionParameters configInfo, clsLineItemMaster currentLIM, out bool wasBooked, out SpecialOrderStatus specialOrderStatus,
            string topInfo, out string newTopInfo)
        {
            clsLineItemMaster lim;
            if (subconfiguratorContext != null)
            {
                lim = subconfiguratorContext.NextLIM;
            }
            else if (context == ConfigurationSessionContexts.EditLine)
            {
                lim = configInfo.EditedLIM;
            }
            else
            {
                var number = configInfo.OutputLineItemMasters.Count > 0
                    ? GetBaseNumberForNewLine(configInfo)
                    : configInfo.Quote != null ? configInfo.Quote.NextLineItemMasterNumber : clsQuotation.LineNumberSeed;
                lim = new clsLineItemMaster(number);
            }

            newTopInfo = SetNextLIM(lim, context != ConfigurationSessionContexts.EditLine, out wasBooked, out specialOrderStatus,
                subconfiguratorContext != null, topInfo);
            return lim;
        }

        /// <summary>
        /// Reads the state the session shows for its next line: booked when its first line has an
        /// order date, and its special order status; returns the top text naming that status for a
        /// special order line (empty otherwise, and in a subconfigurator).
        /// </summary>
        public static string SetNextLIM(clsLineItemMaster lim, bool newLine, out bool wasBooked, out SpecialOrderStatus specialOrderStatus,
            bool inSubconfigurator, string topInfo)
        {
            var first = lim.FirstLineOrNull;
            wasBooked = lim.LineItemWasBooked();
            specialOrderStatus = first == null ? SpecialOrderStatus.None : first.specialOrderStatus;

            if (inSubconfigurator || specialOrderStatus == SpecialOrderStatus.None)
            {
                return string.Empty;
            }

            return string.Format(Resources.Strings.SpecialOrderLineTopInfo, topInfo, specialOrderStatus);
        }

        /// <summary>
        /// Keeps the answer the user gave as a suggested change of the workflow being tracked (a
        /// later answer to the same question replaces it); nothing while tracking is off or
        /// paused, for an answer already selected, or while single or selected units are shown.
        /// </summary>
        public static void TrackEditsForGlobalChanges(UserConfigurationChangeManager changes, MultiBrandDataAccess allDataAccess, QuestionInformation question,
            bool typedAnswer, string answerText, bool alreadySelected, AnswerTag sourceAnswer, AWindowGroup windowGroup, bool inSingleOrMultiUnitMode,
            bool fromReplay)
        {
            if (changes == null || changes.TrackedWorkflow == UserConfigurationChangeWorkflows.None || changes.Paused ||
                alreadySelected || inSingleOrMultiUnitMode)
            {
                return;
            }

            var questionName = question.Question != null ? question.Question.BackendName : question.QuestionText;
            changes.SuggestedChanges.RemoveAll(c => c.Workflow == changes.TrackedWorkflow && c.BrandID == question.BrandID && c.Question == questionName);
            changes.SuggestedChanges.Add(new UserConfigurationChange
            {
                Workflow = changes.TrackedWorkflow,
                BrandID = question.BrandID,
                Question = questionName,
                Answer = typedAnswer ? answerText : sourceAnswer.Answer.BackendName,
            });
        }

        /// <summary>
        /// Pairs each message with the shown question it is about (its source question or
        /// dimension; a conflict notification with the question being answered). The question that
        /// triggered the conflict notifications is the one being answered when there are some.
        /// </summary>
        public static void BuildQuestionLimitationList(List<Tuple<QuestionInformation, Limitations>> questionLimitations,
            out QuestionInformationForReselection questionThatTriggeredConflictNotifications, QuestionInformationForReselection questionBeingAnswered,
            AWindowGroup windowGroup, List<QuestionSectionInformation> questionSections, LimitationList allMessages, LimitationList conflictNotificationMessages)
        {
            questionLimitations.Clear();
            questionThatTriggeredConflictNotifications = conflictNotificationMessages.Count > 0 ? questionBeingAnswered : null;
            if (questionSections == null)
            {
                return;
            }

            var shown = QuestionSectionInformation.EnumerateQuestions(questionSections).ToList();
            foreach (var limitation in allMessages)
            {
                Question source = conflictNotificationMessages.Contains(limitation) && questionBeingAnswered != null
                    ? questionBeingAnswered.SelectedQuestion
                    : limitation.ReferenceToSource as Question;
                if (source == null)
                {
                    continue;
                }

                var question = shown.FirstOrDefault(q => ReferenceEquals(q.Question, source) || ReferenceEquals(q.Dimension, source) ||
                    (q.Question ?? q.Dimension) != null && (q.Question ?? q.Dimension).BackendName == source.BackendName);
                if (question != null)
                {
                    questionLimitations.Add(Tuple.Create(question, limitation));
                }
            }
        }

        /// <summary>
        /// The answers offered for a shown question or dimension, the invisible ones only when
        /// asked, in their order. With displayUnansweredAnswer an empty tag comes first and is the
        /// selected one; otherwise the tag of the current answer is (null when none is chosen).
        /// </summary>
        public static IEnumerable<AnswerTag> GetAnswerTagsForQuestion(QuestionInformation questionInfo, bool displayUnansweredAnswer,
            bool includeInvisibleAnswers, out AnswerTag selectedAnswer, ConfigurationSessionParameters configInfo, ConfigurationSessionContexts context,
            bool productSelectionIsForChangeWorkflow, QuestionSectionInformation productSelectionSection, NumericDisplayParameters numericDisplayParameters,
            ProductTreeInfo currentProductTree, List<QuickCode> quickcodesThatSetProperties)
        {
            var tags = new List<AnswerTag>();
            selectedAnswer = null;
            if (displayUnansweredAnswer)
            {
                selectedAnswer = new AnswerTag(null);
                tags.Add(selectedAnswer);
            }

            Question question = (Question)questionInfo.Dimension ?? questionInfo.Question;
            if (question == null)
            {
                if (productSelectionSection != null && productSelectionSection.SubQuestions.Contains(questionInfo))
                {
                    AddProductSelectionAnswerTags(tags, questionInfo, configInfo, currentProductTree);
                }
                return tags;
            }

            foreach (Answer answer in question.Answers.Cast<Answer>().OrderBy(a => a.Order))
            {
                if (!answer.Visible && !includeInvisibleAnswers)
                {
                    continue;
                }

                var tag = new AnswerTag(answer);
                tags.Add(tag);
                if (!displayUnansweredAnswer && answer == question.CurrentAnswer)
                {
                    selectedAnswer = tag;
                }
            }

            return tags;
        }

        /// <summary>
        /// Records a finished line: the session's finish time and brand, the time spent on an
        /// edited line, and the line's configure record with its clicks and keystrokes (when a
        /// recorder is set). The favorite used for the line is not carried to the next one.
        /// </summary>
        public static void PerformUnitFinishMetrics(FinishTypes finishType, AWindowGroup windowGroup, DateTime configurationStartTime,
            ConfigurationSessionContexts context, ConfigurationSessionParameters configInfo, int numAnswerClicks, int numNavClicks,
            int numAnswerKeyStrokes, int numNavKeyStrokes, InitialConfigurationMethods initialConfigurationMethod,
            ref bool useMyFavoriteToConfigureLine, ref bool fromEdit, ref bool wasNew, ref bool forFinish)
        {
            fromEdit = context == ConfigurationSessionContexts.EditLine;
            wasNew = !fromEdit;
            forFinish = finishType == FinishTypes.FinishAndExit;

            var finished = DateTime.Now;
            var brandID = windowGroup.DataAccess.CurrentBrandID;
            var info = configInfo.ConfigurationSessionPerformanceInfo;
            if (info != null)
            {
                info.ConfigurationFinishedTime = finished;
                info.BrandID = brandID;
            }

            var recorder = AddPerformanceDataStatic.AddPerformanceDataObject;
            if (recorder != null)
            {
                var sessionID = info != null ? info.ConfigurationSessionID : Guid.Empty;
                if (fromEdit)
                {
                    recorder.InsertConfiguratorPerformanceRecordTimed(configurationStartTime, finished, TimedInfoOperation.OnEditCompleted,
                        true, ConfiguratorTypes.WindowAndDoor, finishType.ToString(), sessionID, true, brandID);
                }

                recorder.InsertPerformanceRecordOperationTotals(OperationType.Configure, true, ConfiguratorTypes.WindowAndDoor, null, false,
                    string.Format("{0} answer clicks, {1} navigation clicks, {2} answer keystrokes, {3} navigation keystrokes, {4}, favorite {5}",
                        numAnswerClicks, numNavClicks, numAnswerKeyStrokes, numNavKeyStrokes, initialConfigurationMethod, useMyFavoriteToConfigureLine),
                    brandID);
            }

            useMyFavoriteToConfigureLine = false;
        }

        /// <summary>The next line numbered in the session comes after the lines of the one just generated.</summary>
        public static void UpdateNextMinorLineNumber(ConfigurationSessionParameters configInfo, clsLineItemMaster generatedLim)
        {
            foreach (var line in generatedLim.LineItems)
            {
                configInfo.NextMinorLineNumber = Math.Max(configInfo.NextMinorLineNumber, line.Number + 1);
            }
        }

        /// <summary>
        /// The quote takes the product groups of the finished line; when that adds one, the
        /// session's full product tree (filtered by them) is to be made again.
        /// </summary>
        public static void PerformUnitFinishFilteringUpdates(ConfigurationSessionParameters configInfo, clsLineItemMaster completedLIM, out bool clear)
        {
            clear = false;
            if (configInfo.Quote == null)
            {
                return;
            }

            foreach (var productGroup in completedLIM.AssociatedProductGroups)
            {
                if (!configInfo.Quote.AssociatedProductGroups.Contains(productGroup))
                {
                    configInfo.Quote.AssociatedProductGroups.Add(productGroup);
                    clear = true;
                }
            }
        }

        /// <summary>
        /// Clears the Q&amp;A script history the user may view. Nothing in the given code keeps such a history (the PK
        /// library writes its script trace to the log), so there is nothing to clear.
        /// </summary>
        public static void ClearAllQAHistoryLogs(AWindowGroup windowGroup)
        {
        }

        /// <summary>A brand's own logic for a chosen answer; the given code holds none, so the output is left as it is.</summary>
        public static void PerformCustomLogicForAnswerSelection(AnswerTag sourceAnswer, AWindowGroup windowGroup, QuestionInformation question,
            ConfigurationSessionParameters configInfo, ref bool doOutput)
        {
        }

        /// <summary>The quote takes the stored preferences of the session's brands, when it holds none yet.</summary>
        public static void MakeQuotePreferencesAvailable(ConfigurationSessionParameters configInfo)
        {
            if (configInfo.Quote != null && configInfo.Quote.ConfiguratorPreferences == null)
            {
                configInfo.Quote.ConfiguratorPreferences = configInfo.MainDataAccess.GetPreferences(configInfo.AllDataAccess.All.Keys.ToList());
            }
        }

        /// <summary>
        /// The window group a line was configured as, read back by the line converter on the line's
        /// brand (checking it against the brand's latest PK when asked; what that changed comes back
        /// as the message).
        /// </summary>
        public static AWindowGroup ConvertExistingLIMToWG(ConfigurationSessionParameters configInfo, clsLineItemMaster lim, bool checkPKUpdate, out string pkUpdateMessage)
        {
            var parameters = new ConvertLIMToWGParams { DataAccess = DataAccessForBrand(configInfo, lim.BrandID), CheckPKUpdate = checkPKUpdate };
            var windowGroup = new Convertor(configInfo.NoClientStockUnits, configInfo.ConfiguratorAppObject, false).ConvertLIMToWG(lim, parameters);
            pkUpdateMessage = parameters.PKUpdateMessages;
            return windowGroup;
        }

        /// <summary>The assessment a line was configured from, on its brand; none when the line keeps none.</summary>
        public static AWindowGroup InitializeAssessment(ConfigurationSessionParameters configInfo, ConfigurationSessionContexts context,
            clsLineItemMaster nextLIM, SubsessionContextInformation subconfiguratorContext)
        {
            if (nextLIM == null || nextLIM.TouchQuote == null || !nextLIM.TouchQuote.HasAssessmentUnitConfiguration())
            {
                return null;
            }

            var assessment = (AWindowGroup)DataAccessForBrand(configInfo, nextLIM.TouchQuote.AssessmentBrandID).GetWindowGroupStandardObject();
            assessment.LoadSerialization(nextLIM.TouchQuote.AssessmentUnitConfiguration, false);
            return assessment;
        }

        /// <summary>
        /// The window group the session starts on: an edited line's group loaded from its text (with
        /// an untouched copy as the original), a line built from its assessment the assessment's
        /// group (the assessment is forced when a new line has one), else the new group the session
        /// was handed. No favorite or clone is chosen here.
        /// </summary>
        public static AWindowGroup InitializeWindowGroup(ConfigurationSessionContexts context, ConfigurationSessionParameters configInfo, clsLineItemMaster nextLIM,
            AWindowGroup assessmentWindowGroup, out AnswerTag cloneOrFavoriteTag, out bool forceAssessment, out bool forceFavorite,
            out AWindowGroup originalEditWindowGroup, out AWindowGroup originalEditWindowGroupCopy)
        {
            cloneOrFavoriteTag = null;
            forceFavorite = false;
            forceAssessment = false;
            originalEditWindowGroup = null;
            originalEditWindowGroupCopy = null;
            string pkUpdateMessage;

            if (context == ConfigurationSessionContexts.EditLine && !string.IsNullOrEmpty(nextLIM.UnitConfiguration))
            {
                originalEditWindowGroup = ConvertExistingLIMToWG(configInfo, nextLIM, false, out pkUpdateMessage);
                originalEditWindowGroupCopy = originalEditWindowGroup;
                return ConvertExistingLIMToWG(configInfo, nextLIM, true, out pkUpdateMessage);
            }

            if (assessmentWindowGroup != null && (context == ConfigurationSessionContexts.BuildFromAssessment || context == ConfigurationSessionContexts.NewLine))
            {
                forceAssessment = context == ConfigurationSessionContexts.NewLine;
                var windowGroup = (AWindowGroup)((IAppDataAccess)assessmentWindowGroup.DataAccess).GetWindowGroupStandardObject();
                windowGroup.LoadSerialization(nextLIM.TouchQuote.AssessmentUnitConfiguration, false);
                return windowGroup;
            }

            return configInfo.WindowGroup;
        }

        private static IAppDataAccess DataAccessForBrand(ConfigurationSessionParameters configInfo, int brandID)
        {
            IAppDataAccess dataAccess;
            return configInfo.AllDataAccess != null && configInfo.AllDataAccess.All.TryGetValue(brandID, out dataAccess) ? dataAccess : configInfo.MainDataAccess;
        }
    }
}
