namespace WeltaRia
{
    /// <summary>What a vendor's system asks the client's remoting host (VendorRemoteHost.RunFunction) to do.</summary>
    public enum RunFunctionAction
    {
        InvalidAction,
        CreateQuote,
        EditQuote,
        CopyQuote,
        ReopenQuote,
        GetProposal,
        GetWork,
        MarkQuoteBodyAsLost,
        MarkQuoteAsLost,
        MarkQuoteAsWon,
        GetQuoteByID,
        PrintProposal,
        PrintWorkOrder,
        GetVendorPassword,
        CreateBlankQuote,
        ViewInvoice,
        CreateBlankBackgroundQuote
    }
}
