namespace WeltaRia.BaseCampDealerIntegration
{
    /// <summary>
    /// Kinds of custom field the configuration's CustomFields section names (element name = kind +
    /// index, e.g. QuoteField3); None marks a name that matches no kind.
    /// </summary>
    enum BaseCampDealerIntegrationCustomFieldTypes
    {
        None,
        QuoteNotes,
        QuoteField,
        QuoteCustomTiny,
        ClientExtraField,
        LineItemNotes,
        LineItemField
    }
}
