using WeltaRia;

namespace ZALDETIA.BOMGenerator.Logic
{
    /// <summary>The helper's settings: the BOM database's connection, the tool's configuration and its help logo.</summary>
    public class HelperClassSettings
    {
        public string ConnectionString { get; set; }
        public string HelpLogo { get; set; }
        public PKToolsConfig ToolsConfig { get; set; }
    }
}
