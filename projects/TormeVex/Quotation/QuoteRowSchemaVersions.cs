namespace TormeVex.Quotation
{
    /// <summary>The layout of the quote rows a quote is loaded from.</summary>
    public enum QuoteRowSchemaVersions
    {
        clsLiveBuildVersion,
        FlagTextInQuoteRow,
        FlagTextInHistoryTable,
        eVersionOne,
        eVersionTwo,
        Schema_Interim_Version,
        Schema_8a96650f_1ac8_42b3_bed1_87806ff3ef3f,
        Version1,
        Version2,
        DBVersion1,
        SchemaVersion2,
        LegacyQuoteLineItemMaster,
        CurrentQuoteLineItemMaster,
        VersionOne,
        VersionTwo,
        MaxLineRowSchemaVersion,
        V2
    }
}
