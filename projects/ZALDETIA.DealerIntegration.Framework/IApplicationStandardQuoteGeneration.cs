namespace ZALDETIA.DealerIntegration.Framework
{
    /// <summary>
    /// An application's generation of the standard quote a dealer integration takes: its outcome,
    /// the standard quote's serialization when it succeeds, and the error text.
    /// </summary>
    public interface IApplicationStandardQuoteGeneration
    {
        StandardQuoteGenerationReturnCode ReturnCode { get; }
        string StandardQuoteSerialization { get; }
        string Error { get; }
    }
}
