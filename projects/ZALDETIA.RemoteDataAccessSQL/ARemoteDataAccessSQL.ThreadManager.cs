/*
 * Explicit IMessagesDataAccess members that the server data access refuses: saving messages and
 * deleting local messages by reason code both throw NotSupportedException, and callers reach them
 * only through the interface.
 */
using System.Collections.Generic;
using TormeVex;

namespace ZALDETIA.IDataAccess
{
    /// <summary>Written from WeltaRia.ThreadManager (a manufacturer's message threads work on the server database).</summary>
    public abstract partial class ARemoteDataAccessSQL
    {
        bool IMessagesDataAccess.SaveMessages(List<Message> alMessages)
        {
            // Every call throws, so a caller must not route message saves to the server data
            // access; the list is never read.
            throw new System.NotSupportedException("The server database keeps its own messages.");
        }

        void IMessagesDataAccess.DeleteLocalMessagesWithReasonCode(int iCodeForMessagesToDelete)
        {
            // Throws for any reason code, including zero.
            throw new System.NotSupportedException("The server database keeps no local messages.");
        }
    }
}
