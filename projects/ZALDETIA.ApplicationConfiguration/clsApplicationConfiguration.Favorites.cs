namespace ZALDETIA.ApplicationConfiguration
{
    /// <summary>The settings the favorites window (FavoritesWindows) reads.</summary>
    public partial class clsApplicationConfiguration
    {
        /// <summary>What the system calls the favorites, and how many a user may keep.</summary>
        public string MyFavoritesName { get; private set; } = Strings.MyFavoritesName;
        public int MaxMyFavorites { get; private set; }
        /// <summary>What the system calls a client, and clients.</summary>
        public string SystemNameClientSingular { get; private set; } = string.Empty;
        public string SystemNameClientPlural { get; private set; } = string.Empty;

        private void ProcessFavoritesSetting(string Name, string sValue, bool bValue)
        {
            int iValue;
            switch (Name)
            {
                case "MyFavoritesName": MyFavoritesName = sValue; break;
                case "MaxMyFavorites": if (int.TryParse(sValue, out iValue)) MaxMyFavorites = iValue; break;
                case "SystemNameClientSingular": SystemNameClientSingular = sValue; break;
                case "SystemNameClientPlural": SystemNameClientPlural = sValue; break;
                default: ProcessServerSetting(Name, sValue, bValue); break;
            }
        }
    }
}
