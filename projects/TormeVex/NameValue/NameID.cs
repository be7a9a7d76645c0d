namespace TormeVex.NameValue
{
    /// <summary>A name with its integer ID.</summary>
    public class NameID
    {
    }
}
