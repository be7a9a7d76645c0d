using System.Collections.Generic;
using System.Linq;

namespace WeltaRia
{
    /// <summary>The workflows whose configuration changes are tracked (ZALDETIA.UpdatePK combines them).</summary>
    [System.Flags]
    public enum UserConfigurationChangeWorkflows
    {
        None = 0,
        /// <summary>The answers that become the quote's preferences.</summary>
        PreferenceUpdates = 1,
        /// <summary>The answers that may be applied to the quote's other lines.</summary>
        GlobalChanges = 2,
        ChangeWorkflow = 4,
        ChangeWorkflowPart2 = 8,
        MullConfiguration = 16,
        GlobalChangeAfterEditWorkFlow = 32,
        CWSavingsRulesAfterEditChangesWorkFlow = 64,
        TestScriptCreateLine = 128,
        DecMode = 256,
        DecStepsMode = 512,
        SubconfiguratorMulling = 1024,
        /// <summary>The answers of a touch quote assessment that may be applied to the quote's other checked lines (WeltaRia.PKTestHarness).</summary>
        TouchQuoteForWindowsAssessment = 2048,
    }

    /// <summary>A change the user made to a question's answer, suggested again to a later workflow.</summary>
    public class UserConfigurationChange
    {
        public UserConfigurationChangeWorkflows Workflow { get; set; }
        public int BrandID { get; set; }
        public string Question { get; set; }
        public string Answer { get; set; }

        /// <summary>The change as a quote preference: the question's answer for the brand.</summary>
        public TormeVex.Preferences.clsPreferences ToPreference()
        {
            return new TormeVex.Preferences.clsPreferences { BrandID = BrandID, Name = Question, AnswerName = Answer };
        }
    }

    /// <summary>The changes a manager keeps, as the manager's text holds them.</summary>
    public class UserConfigurationChangeList : List<UserConfigurationChange>
    {
        public string GetSerialization()
        {
            return TormeVex.ModelData.ToXml(this);
        }

        public void LoadSerialization(string serialization)
        {
            TormeVex.ModelData.FromXml(this, serialization);
        }
    }

    public partial class UserConfigurationChangeManager
    {
        /// <summary>The changes each workflow kept (serialized with the manager).</summary>
        public UserConfigurationChangeList SuggestedChanges { get; set; } = new UserConfigurationChangeList();

        /// <summary>The workflows being tracked (the flags the caller set up, ZALDETIA.UpdatePK's preference updates and global changes, and those started since), or None when nothing is.</summary>
        public UserConfigurationChangeWorkflows TrackedWorkflow { get; set; }
        public bool Paused { get; set; }

        public void StartTracking(UserConfigurationChangeWorkflows workflow = UserConfigurationChangeWorkflows.ChangeWorkflow)
        {
            TrackedWorkflow |= workflow;
            Paused = false;
        }

        public void PauseTracking()
        {
            Paused = TrackedWorkflow != UserConfigurationChangeWorkflows.None;
        }

        /// <summary>Whether tracking is paused, which a workflow that paused it (such as a mull) checks before it resumes.</summary>
        public bool TrackingIsPaused(UserConfigurationChangeWorkflows workflow)
        {
            return Paused;
        }

        public void ResumeTracking(UserConfigurationChangeWorkflows workflow)
        {
            TrackedWorkflow |= workflow;
            Paused = false;
        }

        /// <summary>Stops tracking; the workflow's changes kept so far stay.</summary>
        public void CancelTracking(UserConfigurationChangeWorkflows workflow = UserConfigurationChangeWorkflows.None)
        {
            TrackedWorkflow = workflow == UserConfigurationChangeWorkflows.None ? workflow : TrackedWorkflow & ~workflow;
            Paused = Paused && TrackedWorkflow != UserConfigurationChangeWorkflows.None;
        }

        /// <summary>Drops the changes a workflow kept.</summary>
        public void ClearTracking(UserConfigurationChangeWorkflows workflow)
        {
            SuggestedChanges.ForEach(c => c.Workflow &= ~workflow);
            SuggestedChanges.RemoveAll(c => c.Workflow == UserConfigurationChangeWorkflows.None);
        }

        /// <summary>Ends tracking of the workflow (the one tracked when none is named).</summary>
        public void FinishAndProcessTracking(UserConfigurationChangeWorkflows workflow = UserConfigurationChangeWorkflows.None)
        {
            CancelTracking(workflow);
        }

        public bool HasSuggestedChanges(UserConfigurationChangeWorkflows workflow)
        {
            return SuggestedChanges.Any(c => (c.Workflow & workflow) != 0);
        }

        public List<UserConfigurationChange> GetSuggestedChanges(UserConfigurationChangeWorkflows workflow)
        {
            return SuggestedChanges.Where(c => (c.Workflow & workflow) != 0).ToList();
        }
    }
}
