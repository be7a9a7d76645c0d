namespace BaseCampCommon
{
    /// <summary>One client install that Base Camp keeps up to date; Location is the path of its ParadigmPlus.exe.</summary>
    public class ClientConfig
    {
        public string Location = string.Empty;
        public string ClientName = string.Empty;
        public string UserName = string.Empty;
        public string Password = string.Empty;
        public string Version = string.Empty;
        public bool LowVersion = false;
        public bool IsRemoved = false;
        public bool UseBackup = false;
        public bool ProcessAutoloadersEnabled = true;

        /// <summary>True when the install is in use and its version is high enough for autoloading.</summary>
        public bool CanBeUpdated()
        {
            return !IsRemoved && SharedFunctions.SupportsAutoloading(Version);
        }

        public ClientConfig Clone()
        {
            return (ClientConfig)MemberwiseClone();
        }
    }
}
