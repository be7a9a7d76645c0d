namespace TormeVex
{
    /// <summary>The context a user works in (the server stores it as its number; a search for all
    /// contexts takes the positive ones).</summary>
    public enum UserContexts
    {
        Dealer = 1,
        Order,
        WhiteTailCommandCenter,
    }
}
