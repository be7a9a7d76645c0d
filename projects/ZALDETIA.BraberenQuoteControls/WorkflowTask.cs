using System;
using System.Windows.Forms;
using ZALDETIA.ApplicationObject;
using ZALDETIA.CustomUIFramework.Events;
using ZALDETIA.CustomUIFramework.Views;
using ZALDETIA.WorkflowProject;

namespace ZALDETIA.BraberenQuoteControls.CustomUI
{
    /// <summary>
    /// What the workflow tab hands its tasks region (TorraTo's workflow tasks tab): the module puts its
    /// page first in WorkflowTabControl.
    /// </summary>
    public class CustomWorkflowTaskParameters
    {
        public clsApplicationObject AppObject { get; set; }
        public bool ReadOnly { get; set; }
        public WorkflowHelper WorkflowHelper { get; set; }
        public TabControl WorkflowTabControl { get; set; }
    }

    public interface IWorkflowTaskView : IView
    {
    }

    /// <summary>The workflow tab page named TabName was selected or is to be refreshed.</summary>
    public class CustomWorkflowTabEventParameters
    {
        public string TabName { get; set; }
    }

    public class CustomWorkflowTabChangeEvent : CustomUIEvent<CustomWorkflowTabEventParameters> { }

    public class CustomWorkflowTabRefreshEvent : CustomUIEvent<CustomWorkflowTabEventParameters> { }

    /// <summary>The task selected in the tasks tab belongs to this quote (Guid.Empty: none).</summary>
    public class CustomWorkflowTaskTabQuoteSelectionChangeEventParameters
    {
        public Guid QuoteID { get; set; }
    }

    public class CustomWorkflowTaskTabQuoteSelectionChangeEvent : CustomUIEvent<CustomWorkflowTaskTabQuoteSelectionChangeEventParameters> { }

    /// <summary>The tasks tab's View Quote menu was clicked.</summary>
    public class CustomWorkflowTabViewDiagramClickParameters
    {
        public object Sender { get; set; }
        public EventArgs Event { get; set; }
    }

    public class CustomWorkflowTaskTabViewDiagramClickEvent : CustomUIEvent<CustomWorkflowTabViewDiagramClickParameters> { }
}
