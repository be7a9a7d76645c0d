namespace TormeVex
{
    public partial class ConfiguratorStruct
    {
        /// <summary>The PK DLLs of this version, handed to a configurator in the caller's AppDomain.</summary>
        public PKDLLInfoByVersionList PKDLLInfo { get; set; }

        public ConfiguratorStruct Clone()
        {
            return (ConfiguratorStruct)MemberwiseClone();
        }
    }
}
