/*
 * The members after Success take the next integers in order, 1 through 10. Inserting or reordering
 * members shifts the values of later ones.
 */
namespace ZALDETIA.DealerIntegration.Framework
{
    /// <summary>The outcome of generating a standard quote; 0 is success.</summary>
    public enum StandardQuoteGenerationReturnCode
    {
        Success = 0,
        InvalidUserCredentials,
        ApplicationVersionsError,
        ApplicationUpdateNeeded,
        QuoteNotFoundOnServer,
        FailureToGetAvailableClients,
        UserMissingAccessToQuoteClient,
        UserMissingAccessToQuote,
        FENMEROCommunicationError,
        SetImportFlagError,
        BrandBackendInfoError
    }
}
