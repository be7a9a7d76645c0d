namespace TormeVex.MessageOfTheDay
{
    /// <summary>The format of a message's contents; stored as an int.</summary>
    public enum MessageFormat
    {
        Text = 0
    }
}
