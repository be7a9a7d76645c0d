namespace WeltaRia.Data
{
    /// <summary>The brand's configurator settings, by name.</summary>
    public class ConfigNameValue
    {
    }
}
