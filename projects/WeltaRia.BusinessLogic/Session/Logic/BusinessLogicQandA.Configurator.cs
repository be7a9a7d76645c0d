using System.Collections.Generic;
using System.Linq;
using TormeVex;
using WeltaRia.Data;

namespace WeltaRia.BusinessLogic
{
    public partial class BusinessLogicQandA
    {
        /// <summary>
        /// Brings a group up to date after its answers changed, as the session's update does: its
        /// window sets' windows laid out again when asked, the start Ys, the mulled groups, the
        /// grilles' truncations, the drawing, and the limitations when asked.
        /// </summary>
        public static void RunUpdateTheWorld(AWindowGroup windowGroup, bool lookAtWrapUnitSeparate, bool resetGrilleTruncation, bool runFillWindowsForAllWS, bool calcLimitations)
        {
            if (runFillWindowsForAllWS)
            {
                foreach (AWindowset windowset in windowGroup.WindowSets)
                    windowset.FillWindowsWrap();
            }
            if (!windowGroup.DrawMeUpdatesStartYs)
                windowGroup.CalculateStartYs();
            windowGroup.CalcMullWindowGroups(lookAtWrapUnitSeparate);
            windowGroup.LoadGrillesTruncations(resetGrilleTruncation);
            windowGroup.DrawMe();
            if (calcLimitations)
                windowGroup.CalcAllLimitations(true, false);
        }

        /// <summary>
        /// Answers each shown, unanswered question of the group's windows with its default answer,
        /// else its first shown answer that is not blank (as the configurator answers what is unanswered).
        /// </summary>
        public static void AnswerUnansweredQuestions(AWindowGroup windowGroup, NumericDisplayParameters numericDisplayParameters, MultiBrandDataAccess dataAccess, ConfiguratorAppObject configAppObject)
        {
            foreach (AWindowset windowset in windowGroup.WindowSets)
            {
                foreach (AWindow window in windowset.Windows)
                {
                    foreach (QuestionGroup group in window.QuestionGroups)
                    {
                        foreach (Question question in group.Questions.ToList())
                        {
                            List<Answer> answers = question.GetVisibleAnswers().FindAll(a => !a.IsBlankAnswer());
                            if (question.Visible && question.CurrentAnswer == null && string.IsNullOrEmpty(question.CurrentStringValue) && answers.Count > 0)
                            {
                                Answer answer = answers.Find(a => a.IsDefaultAnswer(question.DefaultAnswer, question.QuestionType)) ?? answers[0];
                                window.TrackQuestionChange(question, answer.BackendName, AnsweredBy.Default);
                            }
                        }
                    }
                }
            }
        }

        /// <summary>Whether the window shows grilles: it offers a grille application and its grille question group is not hidden.</summary>
        public static bool AreGrillesVisible(AWindow window)
        {
            return window.AllGrilleApps.Count > 0 && (window.GrilleQuestionGroup == null || window.GrilleQuestionGroup.Visible);
        }

        /// <summary>An assessment product shows the window set its unit was built on.</summary>
        public static void GenerateAssessmentGridProductConfiguration(AssessmentTQProduct product, AWindowGroup windowGroup, AWindowset windowset, ZALDETIA.User.clsUser user, NumericDisplayParameters numericDisplayParameters)
        {
            if (windowset != null)
            {
                product.WSID = windowset.WSID;
                product.WSDisplayName = windowset.DisplayName;
            }
        }

        /// <summary>A touch quote product takes its step set: nothing in the tree shows more of its grid, so the product stays as it is.</summary>
        public static void GenerateTouchQuoteGridProductConfiguration(AssessmentTQProduct product, AvailableStepSetInformation stepSet, ZALDETIA.User.clsUser user, NumericDisplayParameters numericDisplayParameters, ParadigmPlusAppConfig appConfig)
        {
        }

        /// <summary>The group's preference changes: the preference groups are kept by the caller, so nothing is saved here.</summary>
        public static void SavePreferenceChanges(AWindowGroup windowGroup, ConfiguratorAppObject configAppObject, PreferenceGroupList preferenceGroups, string preferenceGroupsXML)
        {
        }

        /// <summary>
        /// A window set question answered: a tip-to-tip dimension takes the chosen answer or the
        /// number typed (in backend units) through the window set's tip-to-tip change; another
        /// dimension takes it directly. Nothing changes for a display-only change.
        /// </summary>
        public static void WindowsetPropChanged(WindowsetPropChangedParams parameters, NumericDisplayParameters numericDisplayParameters, AnsweredBy answeredBy)
        {
            if (parameters.DisplayOnly || parameters.Dimension == null)
            {
                return;
            }
            if (parameters.Answer.Answer != null)
            {
                parameters.Dimension.SetCurrentAnswerByAnswerNameAndAnsweredBy(parameters.Answer.Answer.BackendName, answeredBy);
                return;
            }
            float value;
            if (!float.TryParse(parameters.Answer.Value, System.Globalization.NumberStyles.Float, System.Globalization.CultureInfo.InvariantCulture, out value))
            {
                return;
            }
            if (parameters.QuestionType == WindowSetQuestionEnum.TipToTipDimension)
            {
                parameters.Windowset.TrackTipToTipDimensionChange(parameters.TipToTipDimensions, parameters.Dimension, value, answeredBy);
            }
            else
            {
                parameters.Dimension.SetCurrentFloatValueAndAnsweredBy(value, answeredBy);
            }
        }
    }
}
