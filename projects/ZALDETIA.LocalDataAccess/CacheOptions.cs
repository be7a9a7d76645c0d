namespace ZALDETIA.LocalDataAccess
{
    /// <summary>The local copy of server data: whether it is kept, and where.</summary>
    public class CacheOptions
    {
        public bool Enabled { get; set; }
        public string CacheDirectory { get; set; } = string.Empty;
    }
}
