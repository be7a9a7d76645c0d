namespace WeltaRia
{
    /// <summary>The standard room.</summary>
    public class Room : ARoom
    {
    }
}
