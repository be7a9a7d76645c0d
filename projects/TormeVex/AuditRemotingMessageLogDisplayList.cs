/*
 * A list of audit remoting message log entries for display.
 */
using System.Collections.Generic;

namespace TormeVex
{
    public class AuditRemotingMessageLogDisplayList : List<AuditRemotingMessageLogDisplay>
    {
    }
}
