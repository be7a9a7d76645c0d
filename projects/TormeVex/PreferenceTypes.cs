namespace TormeVex
{
    /// <summary>Whose preferences a preferences window edits: a transaction's (the quote's, as the PK test harness opens it).</summary>
    public enum PreferenceTypes
    {
        ptTransaction,
        Client
    }
}
