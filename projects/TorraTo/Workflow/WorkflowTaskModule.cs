/*
 * Module entry point for the workflow task tab. It checks that the parameters and their
 * application object are present, creates the view and links it to this module, copies in both
 * event aggregators and the four view settings, and then initializes the view.
 */
using ZALDETIA.BraberenQuoteControls.CustomUI;
using ZALDETIA.CustomUIFramework.Events;
using ZALDETIA.CustomUIFramework.Modularity;
using ZALDETIA.CustomUIFramework.Views;
using System;

namespace TorraTo.Workflow
{
    public class WorkflowTaskModule: IModule
    {
        public void Initialize(IModuleInitializationInfo moduleInitializationInfo)
        {
            // This is a direct cast, so a wrong argument type throws InvalidCastException. Only
            // the parameters object and AppObject are null-checked; ReadOnly, WorkflowHelper and
            // WorkflowTabControl pass through as given.
            var parameters = (CustomWorkflowTaskParameters)moduleInitializationInfo.ModuleInitializationArgs;
            if (parameters == null)
            {
                throw new Exception("The custom workflow task tab parameters cannot be null.");
            }

            if (parameters.AppObject == null)
            {
                throw new Exception("The custom workflow task tab parameter Application Object cannot be null.");
            }

            var customWorkflowTaskTab = new WorkflowTask();
            View = customWorkflowTaskTab;
            customWorkflowTaskTab.Module = this;

            RegionEventAggregator = moduleInitializationInfo.RegionEventAggregator;
            GlobalEventAggregator = moduleInitializationInfo.GlobalEventAggregator;

            customWorkflowTaskTab.AppObject = parameters.AppObject;
            customWorkflowTaskTab.ReadOnly = parameters.ReadOnly;
            customWorkflowTaskTab.WorkflowHelper = parameters.WorkflowHelper;
            customWorkflowTaskTab.WorkflowTabControl = parameters.WorkflowTabControl;

            // Called last because the view builds its tab from the settings above and subscribes
            // through Module.RegionEventAggregator.
            customWorkflowTaskTab.Initialize();
        }

        public IEventAggregator GlobalEventAggregator { get; set; }

        public IEventAggregator RegionEventAggregator { get; set; }

        public IView View { get; set; }
       
        public void Dispose()
        {
        }
    }
}
