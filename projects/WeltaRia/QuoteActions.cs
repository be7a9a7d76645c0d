namespace WeltaRia
{
    /// <summary>The quote action the remoting host hands to the client (VendorRemoteHost.QuoteAction).</summary>
    public enum QuoteActions
    {
        Copy,
        Reopen,
        Proposal,
        Work,
        LostBody,
        Lost,
        Won,
        NormalGetByID,
        PrintProposal,
        PrintWorkorder,
        BlankQuote,
        ViewInvoice,
        BlankBackgroundQuote
    }
}
