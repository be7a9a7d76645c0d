using System.Collections.Generic;

namespace TormeVex
{
    /// <summary>The messages to show a user, newest first.</summary>
    public class MessageList : List<Message>
    {
    }
}
