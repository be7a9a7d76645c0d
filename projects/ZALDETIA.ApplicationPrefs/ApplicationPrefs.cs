namespace ZALDETIA.ApplicationPrefs
{
    /// <summary>
    /// The user's application preferences. The namespace is declared by no part; only the members
    /// its callers use are here.
    /// </summary>
    public class ApplicationPrefs
    {
        /// <summary>Folder the order integration writes its export file to; empty for the default.</summary>
        public string OrderIntegrationExportPath { get; set; }
    }
}
