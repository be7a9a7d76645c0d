namespace WeltaRia.ProgrammingPoints
{
    public partial class CustomConfiguratorProductGroupsSettings
    {
        /// <summary>The brand's product groups, as its data access holds them.</summary>
        public System.Collections.Hashtable ProductGroups { get; set; }
    }
}
