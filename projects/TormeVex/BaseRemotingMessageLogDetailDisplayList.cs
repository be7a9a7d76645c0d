/*
 * A list of remoting message log detail entries for display.
 */
using System.Collections.Generic;

namespace TormeVex
{
    public class BaseRemotingMessageLogDetailDisplayList : List<BaseRemotingMessageLogDetailDisplay>
    {
    }
}
