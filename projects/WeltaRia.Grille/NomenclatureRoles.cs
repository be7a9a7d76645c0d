namespace WeltaRia.Data
{
    /// <summary>The role of a nomenclature version.</summary>
    public enum NomenclatureRoles
    {
        Catalog,
        BuildFromAssessment,
        Parent,
        None,
        eGuidedProductSelection,
        CommonAttributes,
        // WeltaRiaEditor's global preferences generator makes a preference group for each nomenclature of this role
        RulesEngine,
    }
}
