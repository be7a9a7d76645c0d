namespace TormeVex
{
    public partial class ConfiguratorStruct
    {
        private PKDLLInfoByVersionList m_oPKDLLInfo;

        /// <summary>
        /// The PK DLLs of this version, handed to a configurator in the caller's AppDomain: unless set,
        /// the list the server's version XML holds (PKVersionXML), read as the configurator reads it.
        /// </summary>
        public PKDLLInfoByVersionList PKDLLInfo
        {
            get
            {
                if (m_oPKDLLInfo == null && !string.IsNullOrEmpty(PKVersionXML))
                {
                    m_oPKDLLInfo = new PKDLLInfoByVersionList();
                    m_oPKDLLInfo.LoadSerialization(PKVersionXML, true);
                }
                return m_oPKDLLInfo;
            }
            set { m_oPKDLLInfo = value; }
        }

        public ConfiguratorStruct Clone()
        {
            return (ConfiguratorStruct)MemberwiseClone();
        }
    }
}
