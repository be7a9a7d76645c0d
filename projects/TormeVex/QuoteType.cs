namespace TormeVex
{
    public enum QuoteType
    {
        TwoStep,
    }
}
