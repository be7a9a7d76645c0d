namespace TormeVex
{
    /// <summary>The modules a licence is given for; the name is the module key in the licence tables.</summary>
    public enum LicensedModules
    {
        Quotes,
        WarrantyPortal,
        Configurator,
        None,
        ServiceOrdersOnCompany,
    }
}
