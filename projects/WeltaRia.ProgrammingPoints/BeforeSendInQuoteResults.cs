namespace WeltaRia.ProgrammingPoints
{
    /// <summary>One result that a BeforeSendInQuote hook hands back to the host.</summary>
    public class BeforeSendInQuoteResults
    {
    }
}
