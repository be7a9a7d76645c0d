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
        /// <summary>Every brand the user may configure (ValmeVo's bid sheet units step).</summary>
        btAll,

    }
}
