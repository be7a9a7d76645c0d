namespace ZALDETIA.ApplicationPrefs
{
    public partial class ApplicationPrefs
    {
        /// <summary>The tab a quote opens on; null keeps the quote page's own.</summary>
        public string DefaultStartTab { get; set; }
    }
}
