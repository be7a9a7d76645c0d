using TormeVex;

namespace ZALDETIA.WorkflowProject
{
    /// <summary>Hands a quote's workflow notifications to be previewed or applied.</summary>
    public delegate void WorkflowNotificationsEventHandler(QuoteWFInfo oQuote, NotificationList alNotes);
}
