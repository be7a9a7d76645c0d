namespace TormeVex
{
    /// <summary>One NFRC ratings row: the values of its fields.</summary>
    public class NFRCAnswerValues
    {
    }
}
