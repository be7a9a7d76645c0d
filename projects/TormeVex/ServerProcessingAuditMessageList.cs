/*
 * A list of audit messages, with no members beyond those of List.
 */
using System.Collections.Generic;

namespace TormeVex
{
    public class ServerProcessingAuditMessageList : List<ServerProcessingAuditMessage>
    {
    }
}
