namespace WeltaRia
{
    public partial class InitializationForNonPKCacheDataParms
    {
        /// <summary>A line's configuration a warm start loads once ahead (none: no warm start), and the token that stops it.</summary>
        public string PreloadConfiguration { get; set; }
        public System.Threading.CancellationToken? CancelToken { get; set; }
    }
}
