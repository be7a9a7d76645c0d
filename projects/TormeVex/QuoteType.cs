namespace TormeVex
{
    public enum QuoteType
    {
        TwoStep,
        ReturnDisplay = 1,
        Service = 2
    }
}
