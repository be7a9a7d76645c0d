using System.Windows;
using System.Windows.Controls;
using TormeVex.Brands;
using ZALDETIA.User;

namespace WeltaRia.UI
{
    /// <summary>The UX configurator's control (WPF); the configurator preloads its style dictionary.</summary>
    public class UXConfiguratorControl : UserControl
    {
        /// <summary>The styles the UX configurator's controls share.</summary>
        public static ResourceDictionary StyleDictionary { get; private set; }

        /// <summary>
        /// Builds the style dictionary once, or again when asked. Plainest body: nothing in the tree shows the
        /// styles of a user or brand, so the dictionary holds none.
        /// </summary>
        public static void EnsureStyleDictionaryBuilt(bool rebuild, clsUser user, BrandList brands)
        {
            if (StyleDictionary == null || rebuild)
            {
                StyleDictionary = new ResourceDictionary();
            }
        }
    }
}
