namespace TormeVex.MessageOfTheDay
{
    /// <summary>The format of a message's contents; stored as an int.</summary>
    public enum MessageFormat
    {
        Text = 0,
        /// <summary>Plain text: the same format as Text, under the name the message control reads.</summary>
        Plain = Text,
        RTF = 1
    }
}
