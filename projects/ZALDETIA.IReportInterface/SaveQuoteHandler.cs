namespace ZALDETIA.IReportInterface
{
    /// <summary>Saves the quote for the report viewer; false when it could not.</summary>
    public delegate bool SaveQuoteHandler(TormeVex.Quotation.clsQuotation Quote);
}
