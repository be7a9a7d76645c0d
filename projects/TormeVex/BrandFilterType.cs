namespace TormeVex
{
    public enum BrandFilterType
    {
        NoFilter,
        ClientAssociate,
        DualAssociate,
        UserAssociate,
        OEMOnly,
        OEMAndOwnerBrand,

    }
}
