/*
 * A list of FunctionRemotingMessageLogDisplay entries that adds no members.
 */
using System.Collections.Generic;

namespace TormeVex
{
    public class FunctionRemotingMessageLogDisplayList : List<FunctionRemotingMessageLogDisplay>
    {
    }
}
