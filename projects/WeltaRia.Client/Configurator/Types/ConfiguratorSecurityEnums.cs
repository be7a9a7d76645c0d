namespace ZALDETIA.ConfiguratorInterface
{
    /// <summary>The configurator's security points, checked by their names (ValidateSecurity).</summary>
    public static class ConfiguratorSecurityEnums
    {
        public enum SecurityPoints
        {
            UseCombinedProductSelectionAndDEC,
            UseStepConfigurator
        }
    }
}
