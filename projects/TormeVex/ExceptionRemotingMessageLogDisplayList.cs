/*
 * A list of ExceptionRemotingMessageLogDisplay entries that adds no members.
 */
using System.Collections.Generic;

namespace TormeVex
{
    public class ExceptionRemotingMessageLogDisplayList : List<ExceptionRemotingMessageLogDisplay>
    {
    }
}
