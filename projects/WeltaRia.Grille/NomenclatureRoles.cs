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
        // 122's global preferences generator makes a preference group for each nomenclature of this role
        RulesEngine,
    }
}
