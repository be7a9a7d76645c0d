namespace WeltaRia.WebCommon
{
    /// <summary>
    /// A PK vendor of the PKVendors table: its back-end name, which names its client database
    /// (BackendName + "Client" + the local database's extension), and that database's name.
    /// </summary>
    public class PKVendor
    {
        public int ID { get; set; }
        public string BackendName { get; set; }
        public byte VendorStatus { get; set; }
        public string RemoteDatabaseName { get; set; }

        /// <summary>Whether the vendor keeps a client database: it has a database name.</summary>
        public bool UsesClientDatabase
        {
            get { return !string.IsNullOrEmpty(RemoteDatabaseName); }
        }
    }
}
