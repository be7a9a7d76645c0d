namespace WeltaRia
{
    public partial class CallConfiguratorTranslateLineItemDescriptionParams
    {
        /// <summary>The culture the descriptions are translated to, and why a translation failed.</summary>
        public System.Globalization.CultureInfo TranslationCulture { get; set; }
        public string ErrorMessage { get; set; }
    }
}
