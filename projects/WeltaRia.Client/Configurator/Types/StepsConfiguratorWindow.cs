using WeltaRia.BusinessLogic;

namespace WeltaRia.DECGraphic.Steps
{
    /// <summary>The configurator's steps dialog: the combined dialog, over a session marked as the steps configurator's.</summary>
    public class StepsConfiguratorWindow : CombinedProductSelectionAndDEC
    {
        public StepsConfiguratorWindow()
        {
        }

        public StepsConfiguratorWindow(CombinedProductSelectionAndDECConfiguration configuration, ConfigurationSessionContexts context)
            : base(Steps(configuration), context)
        {
        }

        private static CombinedProductSelectionAndDECConfiguration Steps(CombinedProductSelectionAndDECConfiguration configuration)
        {
            configuration.IsStepsConfigurator = true;
            return configuration;
        }
    }
}
