namespace TormeVex
{
    /// <summary>The configurator and PK version a line is configured with.</summary>
    public partial class ConfiguratorStruct
    {
    }
}
