/*
 * Set through the configurator's write-only DataAccessMode. Members are numbered from zero in
 * order, so inserting one shifts every later value.
 */
namespace WeltaRia
{
    /// <summary>Where the configurator reads its data from.</summary>
    public enum ConfiguratorDataAccessModes
    {
        Local,
        Remote,
        NoAppDomainReallyPoorHackForSSOP,
        LocalSQLDatabase,
        LocalXMLFile,
        RemoteSQLServer,
        USStandard,
        WebServices,
        LocalClosedBraberen,
        Web,
        Manager,
        Tool,
        Alternative,
    }
}
