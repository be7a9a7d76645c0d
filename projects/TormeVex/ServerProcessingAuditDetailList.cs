/*
 * A list of audit detail rows, with no members beyond those of List.
 */
using System.Collections.Generic;

namespace TormeVex
{
    public class ServerProcessingAuditDetailList : List<ServerProcessingAuditDetail>
    {
    }
}
