namespace TormeVex
{
    public partial class ConfiguratorLineItemMasterParams
    {
        /// <summary>The custom options a new line is made with (XML), and whether a failure is thrown on to the caller.</summary>
        public string CustomOptionsXml { get; set; }
        public bool RethrowErrors { get; set; }
    }
}
