namespace WeltaRia.BusinessLogic
{
    /// <summary>
    /// Carries a window set's answers over to the window set that replaces it (a changed product,
    /// a cloned or copied unit): its layout questions, its dimensions (the call width and height
    /// only when they may be synced) and, window by window, the questions both hold.
    /// </summary>
    public static partial class SyncWindowSetObjects
    {
        /// <summary>Whether every window set of the group has a call width (the dimension of that name) to sync by.</summary>
        public static bool CanSyncByCallWidth(AWindowGroup windowGroup, string customDimensionNameWidth, bool forSeriesChange)
        {
            if (string.IsNullOrEmpty(customDimensionNameWidth) || windowGroup.WindowSets.Count == 0)
            {
                return false;
            }

            foreach (AWindowset windowset in windowGroup.WindowSets)
            {
                if (!CanSyncByCallHeight(windowset, customDimensionNameWidth))
                {
                    return false;
                }
            }

            return true;
        }

        /// <summary>Whether the window set has a call height (the dimension of that name) to sync by.</summary>
        public static bool CanSyncByCallHeight(AWindowset windowset, string customDimensionNameHeight)
        {
            return windowset != null && !string.IsNullOrEmpty(customDimensionNameHeight) && windowset.Dimensions[customDimensionNameHeight] != null;
        }

        /// <summary>
        /// Gives the new window set the existing one's answers where it holds the same question or
        /// dimension (by backend name) and the answer is one it offers; its windows are then filled
        /// again. The brand's window set set-up runs before and after.
        /// </summary>
        public static void SyncWindowSetData(AWindowGroup windowGroup, AWindowset existing, ref AWindowset newWindowset, bool existingWindowset,
            string customDimensionNameWidth, string customDimensionNameHeight, bool syncWidths, bool syncHeight,
            SynchronizationContext clonePurpose, bool updatePrice = false)
        {
            if (existing == null || newWindowset == null || ReferenceEquals(existing, newWindowset))
            {
                return;
            }

            var hookParameters = new SyncWindowSetDataParameters { SourceWindowset = existing, TargetWindowset = newWindowset };
            BusinessLogicStacking.RunWindowsetInitialSetup(windowGroup, "BeforeSyncWindowSetData", hookParameters);
            foreach (Question source in existing.LayoutQuestions)
            {
                SyncQuestion(newWindowset, source, newWindowset.LayoutQuestions[source.BackendName]);
            }

            foreach (Dimension source in existing.Dimensions)
            {
                if (source.BackendName == customDimensionNameWidth && !syncWidths || source.BackendName == customDimensionNameHeight && !syncHeight)
                {
                    continue;
                }

                SyncDimension(newWindowset, source, newWindowset.Dimensions[source.BackendName]);
            }

            for (var i = 0; i < newWindowset.Windows.Count && i < existing.Windows.Count; i++)
            {
                AWindow sourceWindow = existing.Windows[i];
                AWindow targetWindow = newWindowset.Windows[i];
                foreach (QuestionGroup group in sourceWindow.QuestionGroups)
                {
                    foreach (Question source in group.Questions)
                    {
                        SyncQuestion(targetWindow, source, targetWindow.QuestionGroups.FindQuestion(source.BackendName));
                    }
                }
            }

            newWindowset.FillWindowsWrap();
            BusinessLogicStacking.RunWindowsetInitialSetup(windowGroup, "AfterSyncWindowSetData", hookParameters);
        }

        private static void SyncQuestion(AVSAObject owner, Question source, Question target)
        {
            if (target == null || !source.Visible || !target.Visible || target.QuestionType != source.QuestionType)
            {
                return;
            }

            if (source.CurrentAnswer != null)
            {
                var answer = target.Answers[source.CurrentAnswer.BackendName];
                if (answer != null && answer != target.CurrentAnswer)
                {
                    owner.TrackQuestionChange(target, answer, source.AnsweredBy);
                }
            }
            else if (source.QuestionType == QuestionTypes.Float && target.CurrentFloatValue != source.CurrentFloatValue)
            {
                owner.TrackQuestionChange(target, source.CurrentFloatValue, source.AnsweredBy);
            }
            else if (source.QuestionType == QuestionTypes.Memo && target.CurrentStringValue != source.CurrentStringValue)
            {
                owner.TrackQuestionChange(target, source.CurrentStringValue, source.AnsweredBy);
            }
        }

        internal static void SyncDimension(AVSAObject owner, Dimension source, Dimension target)
        {
            if (target == null)
            {
                return;
            }

            if (source.CurrentAnswer != null)
            {
                var answer = target.Answers[source.CurrentAnswer.BackendName];
                if (answer != null && answer != target.CurrentAnswer)
                {
                    owner.TrackDimensionChange(target, answer, source.AnsweredBy);
                }
            }
            else if (target.Value != source.Value)
            {
                owner.TrackDimensionChange(target, source.Value, source.AnsweredBy);
            }
        }
    }
}
