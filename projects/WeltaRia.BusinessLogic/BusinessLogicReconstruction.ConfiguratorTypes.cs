/*
 * Rebuilds a saved window group in a fresh session, answering the new group's questions as the
 * saved group's were answered, for PK testing. ReconstructWindowGroup looks up the saved group's
 * brand, loads the saved window set anew, answers its layout questions, lays the set out and fills
 * its windows, then answers each window's questions by pairing windows by position and groups,
 * questions and answers by backend name. The Answer helper records an error for each saved answer
 * the new set cannot take and goes on. Problems end up in the output's error list; the
 * reconstructed group is set only when every step ran.
 */
using System;
using TormeVex;
using TormeVex.Quotation;
using WeltaRia.Data;
using ZALDETIA.ApplicationObject;

namespace WeltaRia.BusinessLogic
{
    /// <summary>What a PK test reconstructs a configuration from: the saved group and the session it is made again in.</summary>
    public class ReconstructWindowGroupParam
    {
        public ReconstructWindowGroupParam(AWindowGroup windowGroup, NumericDisplayParameters numericDisplayParameters, MultiBrandDataAccess dataAccess,
            ConfiguratorAppObject configAppObject, clsApplicationObject applicationObject, string modelpath, int pkVersion, PricingVersions pricingVersion,
            clsQuotation quote, DateTime markupDate)
        {
            WindowGroup = windowGroup;
            NumericDisplayParameters = numericDisplayParameters;
            DataAccess = dataAccess;
            ConfigAppObject = configAppObject;
            ApplicationObject = applicationObject;
            ModelPath = modelpath;
            PKVersion = pkVersion;
            PricingVersion = pricingVersion;
            Quote = quote;
            MarkupDate = markupDate;
        }

        public AWindowGroup WindowGroup { get; }
        public NumericDisplayParameters NumericDisplayParameters { get; }
        public MultiBrandDataAccess DataAccess { get; }
        public ConfiguratorAppObject ConfigAppObject { get; }
        public clsApplicationObject ApplicationObject { get; }
        public string ModelPath { get; }
        public int PKVersion { get; }
        public PricingVersions PricingVersion { get; }
        public clsQuotation Quote { get; }
        public DateTime MarkupDate { get; }
    }

    /// <summary>The reconstructed group and what failed on the way.</summary>
    public class ReconstructWindowGroupOutput
    {
        /// <summary>
        /// Created with the output, so errors can be added before any group exists;
        /// ReconstructedWindowGroup stays null on every early return and on an exception.
        /// </summary>
        public WeltaRia.PKTestingReconstructConfigurationOutput ReturnReconstructOutput { get; } = new WeltaRia.PKTestingReconstructConfigurationOutput();
        public AWindowGroup ReconstructedWindowGroup { get; set; }
    }

    /// <summary>Makes a saved configuration again from its brand, as a user would answer it, for PK testing.</summary>
    public static class BusinessLogicReconstruction
    {
        /// <summary>
        /// The saved group's window set made anew from its brand: its layout questions answered as saved, laid
        /// out and filled, then each window's questions answered as the saved window's (windows in order,
        /// questions and answers by backend name). A saved answer the new set does not offer is an error;
        /// an exception ends the reconstruction with a Threw error.
        /// </summary>
        public static ReconstructWindowGroupOutput ReconstructWindowGroup(ReconstructWindowGroupParam parameters)
        {
            var output = new ReconstructWindowGroupOutput();
            // The error list is shared with the output, so each Add below lands in what the caller
            // receives.
            var errors = output.ReturnReconstructOutput.Errors;
            try
            {
                // Only the first window set is rebuilt; a group with no sets throws here and is
                // reported as a Threw error.
                AWindowset saved = parameters.WindowGroup.WindowSets[0];
                IAppDataAccess dataAccess;
                // The brand is looked up by the saved group's current brand ID among all loaded
                // brands.
                if (!parameters.DataAccess.All.TryGetValue(parameters.WindowGroup.DataAccess.CurrentBrandID, out dataAccess))
                {
                    errors.Add(new WeltaRia.PKTestingReconstructError(WeltaRia.PKTestingReconstructErrorType.GeneralError, "The brand of the configuration is not loaded"));
                    return output;
                }
                AWindowset windowset = (AWindowset)dataAccess.GetWindowSet(saved.WSID, false);
                if (windowset == null)
                {
                    errors.Add(new WeltaRia.PKTestingReconstructError(WeltaRia.PKTestingReconstructErrorType.GeneralError, "Window set " + saved.WSID + " is not in the brand"));
                    return output;
                }
                // A fresh standard group from the brand receives the new set, so nothing of the
                // saved objects is reused.
                AWindowGroup group = (AWindowGroup)dataAccess.GetWindowGroupStandardObject();
                group.WindowSets.Add(windowset);
                // Layout answers go in before ApplyLayoutChangesWrap and FillWindowsWrap run, and
                // windows are paired only after those calls.
                Answer(saved.LayoutQuestions, windowset.LayoutQuestions, errors);
                windowset.ApplyLayoutChangesWrap();
                windowset.FillWindowsWrap();
                // Windows are paired by position up to the shorter count; with 3 saved and 2 new
                // windows only windows 0 and 1 are answered, and no error is recorded for the
                // third.
                for (int i = 0; i < saved.Windows.Count && i < windowset.Windows.Count; i++)
                {
                    AWindow savedWindow = (AWindow)saved.Windows[i];
                    AWindow window = (AWindow)windowset.Windows[i];
                    if (savedWindow.QuestionGroups == null || window.QuestionGroups == null)
                        continue;
                    foreach (var savedGroup in savedWindow.QuestionGroups)
                    {
                        // Groups are matched by exact backend name; a saved group the new window
                        // lacks is skipped without an error.
                        var newGroup = window.QuestionGroups.Find(g => g.BackendName == savedGroup.BackendName);
                        if (newGroup != null)
                            Answer(savedGroup.Questions, newGroup.Questions, errors);
                    }
                }
                // Mulled groups are worked out once all answers are in, before the group is handed
                // back.
                group.CalcMullWindowGroups(false);
                output.ReconstructedWindowGroup = group;
            }
            catch (Exception ex)
            {
                // Any exception stops the run with its message; the partly built group is not
                // returned.
                errors.Add(new WeltaRia.PKTestingReconstructError(WeltaRia.PKTestingReconstructErrorType.Threw, ex.Message));
            }
            return output;
        }

        /// <summary>
        /// Each saved answer is set on the question of the same backend name, and a failure is
        /// recorded without stopping the other questions.
        /// </summary>
        private static void Answer(QuestionList saved, QuestionList questions, System.Collections.Generic.List<WeltaRia.PKTestingReconstructError> errors)
        {
            foreach (Question savedQuestion in saved)
            {
                // Unanswered saved questions are left as the new set has them.
                if (savedQuestion.CurrentAnswer == null)
                    continue;
                Question question = questions.Find(q => q.BackendName == savedQuestion.BackendName);
                // A missing question and a missing answer both end as a null answer, so one error
                // message covers both.
                Answer answer = question == null ? null : question.Answers.Find(a => a.BackendName == savedQuestion.CurrentAnswer.BackendName);
                if (answer == null)
                {
                    errors.Add(new WeltaRia.PKTestingReconstructError(WeltaRia.PKTestingReconstructErrorType.GeneralError,
                        "Question " + savedQuestion.BackendName + " cannot be answered " + savedQuestion.CurrentAnswer.BackendName));
                    continue;
                }
                // Answers are marked as the user's, as if the user had chosen them.
                question.SetCurrentAnswerAndAnsweredBy(answer, AnsweredBy.User);
            }
        }
    }
}
