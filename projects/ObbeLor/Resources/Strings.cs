/*
 * Looks up the discount screens' display texts by key in the ObbeLor.Resources.Strings resources
 * of this assembly. Each static property has its own key and looks its text up again on every
 * read, in the language set by Culture.
 */
namespace ObbeLor.Resources
{
    /// <summary>The discount screens' display texts (Strings.resx).</summary>
    public class Strings
    {
        private static readonly System.Resources.ResourceManager resourceManager =
            new System.Resources.ResourceManager("ObbeLor.Resources.Strings", typeof(Strings).Assembly);

        /// <summary>
        /// Null until set, and GetString then uses the thread's current UI culture. Because it is
        /// static, one assignment changes the language of every later text.
        /// </summary>
        public static System.Globalization.CultureInfo Culture { get; set; }

        public static string DiscountDefaultPercent { get { return resourceManager.GetString("DiscountDefaultPercent", Culture); } }

        public static string EffectiveDatesOverlap { get { return resourceManager.GetString("EffectiveDatesOverlap", Culture); } }

        public static string EffectiveDatesOverlapDoYouWantToContinueToProcessIt { get { return resourceManager.GetString("EffectiveDatesOverlapDoYouWantToContinueToProcessIt", Culture); } }

        public static string ThereAreErrorsWithTheDiscountDetail { get { return resourceManager.GetString("ThereAreErrorsWithTheDiscountDetail", Culture); } }

        public static string ValidationErrors { get { return resourceManager.GetString("ValidationErrors", Culture); } }
    }
}
