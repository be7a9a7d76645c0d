/*
 * A list of audit rows, with no members beyond those of List.
 */
using System.Collections.Generic;

namespace TormeVex
{
    public class ServerProcessingAuditList : List<ServerProcessingAudit>
    {
    }
}
