namespace TormeVex.Quotation
{
    /// <summary>
    /// The layout of the quote rows a quote is loaded from, as the quote row's RowVersion number
    /// stores it: 1 the first layout, 2 the current one. The pieces name each number in their own
    /// words, so those names stand for the same two numbers; the live build's version is the
    /// current one, which a quote saved now has.
    /// </summary>
    public enum QuoteRowSchemaVersions
    {
        clsLiveBuildVersion = 2,
        FlagTextInQuoteRow = 1,
        FlagTextInHistoryTable = 2,
        eVersionOne = 1,
        eVersionTwo = 2,
        Schema_Interim_Version = 1,
        Schema_8a96650f_1ac8_42b3_bed1_87806ff3ef3f = 2,
        Version1 = 1,
        Version2 = 2,
        DBVersion1 = 1,
        SchemaVersion2 = 2,
        LegacyQuoteLineItemMaster = 1,
        CurrentQuoteLineItemMaster = 2,
        VersionOne = 1,
        VersionTwo = 2,
        MaxLineRowSchemaVersion = 2,
        V2 = 2
    }
}
