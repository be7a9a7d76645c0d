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
    }
}
