/*
 * Exposes the editor's display texts as static properties, each looked up by key in the embedded
 * resources under Culture. While Culture is null, the current UI culture is used, and a key that
 * is not found yields null.
 */
namespace WeltaRia.ZALRAZO.ZALRAZOResources
{
    /// <summary>The stained-glass editor's display texts (Strings.resx).</summary>
    public class Strings
    {
        private static readonly System.Resources.ResourceManager resourceManager =
            new System.Resources.ResourceManager("WeltaRia.ZALRAZO.ZALRAZOResources.Strings", typeof(Strings).Assembly);

        public static System.Globalization.CultureInfo Culture { get; set; }

        public static string Layer { get { return resourceManager.GetString("Layer", Culture); } }

        public static string IsNotAvailable { get { return resourceManager.GetString("IsNotAvailable", Culture); } }
    }
}
