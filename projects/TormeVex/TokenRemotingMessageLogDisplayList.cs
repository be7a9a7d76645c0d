/*
 * A plain List of TokenRemotingMessageLogDisplay entries with no members of its own.
 */
using System.Collections.Generic;

namespace TormeVex
{
    public class TokenRemotingMessageLogDisplayList : List<TokenRemotingMessageLogDisplay>
    {
    }
}
