using System;
using TormeVex;

namespace ZALDETIA.LocalDataAccess
{
    /// <summary>
    /// Quote locks and workflow groups in the local store. The local database is this user's own
    /// copy, so no one else can hold a quote's lock; workflows are kept on the server only, so it
    /// has no workflow groups.
    /// </summary>
    public partial class clsDataAccess
    {
        public bool LockQuoteExclusive(Guid quoteID, Guid userID)
        {
            return true;
        }

        public string GetLockUserName(Guid QuoteID)
        {
            return string.Empty;
        }

        public void UnlockQuote(Guid quoteID, Guid userID)
        {
        }

        public WorkflowGroupList GetAllWorkflowGroups()
        {
            return new WorkflowGroupList();
        }
    }
}
