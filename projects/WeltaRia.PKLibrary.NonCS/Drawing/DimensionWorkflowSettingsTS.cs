using System;

namespace WeltaRia.PKLibrary
{
    /// <summary>
    /// The dimension workflow a windowset is configured in (the dealer's, an in-home or in-store
    /// sale's, a manual entry one), which decides the dimensions offered and how they are drawn.
    /// </summary>
    public class DimensionWorkflowSettingsTS
    {
        /// <summary>The program setting that names the workflow.</summary>
        public const string WorkflowSettingName = "DimensionWorkflow";

        public enum WorkflowTypes
        {
            None,
            Dealer,
            InHome,
            InStore,
            LANTEVIA_Manual_Entry
        }

        public WorkflowTypes CurrentWorkFlow { get; private set; }

        /// <summary>The workflow the program's settings name for the windowset; None when they name none.</summary>
        public static DimensionWorkflowSettingsTS GetSettings(AWindowset SourceWindowset)
        {
            DimensionWorkflowSettingsTS settings = new DimensionWorkflowSettingsTS();
            string name;
            WorkflowTypes workflow;
            if (SourceWindowset.ConfigNameValues != null && SourceWindowset.ConfigNameValues.Values.TryGetValue(WorkflowSettingName, out name)
                && Enum.TryParse(name, true, out workflow))
            {
                settings.CurrentWorkFlow = workflow;
            }
            return settings;
        }
    }
}
