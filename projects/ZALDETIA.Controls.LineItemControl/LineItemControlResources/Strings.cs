/*
 * Gives the line item row's texts by name from one ResourceManager on the assembly's Strings
 * resources. Each property passes its own name as the resource key to Get. Get looks the key up in
 * Culture, so the text changes with Culture or, while Culture is null, with the current UI
 * culture.
 */
using System.Globalization;
using System.Resources;

namespace ZALDETIA.Controls.LineItemControl.LineItemControlResources {
  /// <summary>The line item row's texts, read from Strings.resx in the current UI culture.</summary>
  public static class Strings {
    /// <summary>
    /// Created on first use of ResourceManager and then reused for every lookup.
    /// </summary>
    private static ResourceManager s_oResourceManager;

    public static ResourceManager ResourceManager {
      get {
        if (s_oResourceManager == null)
          s_oResourceManager = new ResourceManager("ZALDETIA.Controls.LineItemControl.LineItemControlResources.Strings", typeof(Strings).Assembly);
        return s_oResourceManager;
      }
    }

    /// <summary>
    /// Null leaves the choice of culture to ResourceManager, which then uses the current UI
    /// culture.
    /// </summary>
    public static CultureInfo Culture { get; set; }

    public static string ThisLineItemdoesnothaveavalidentryPleasedeletethelineandrecreate { get { return Get("ThisLineItemdoesnothaveavalidentryPleasedeletethelineandrecreate"); } }
    public static string Version { get { return Get("Version"); } }
    public static string HideChildLines { get { return Get("HideChildLines"); } }
    public static string ShowChildLines { get { return Get("ShowChildLines"); } }
    public static string ThisFieldOnlyAllowsDigits { get { return Get("ThisFieldOnlyAllowsDigits"); } }
    public static string ThisFieldOnlyAllows3DecimalDigits { get { return Get("ThisFieldOnlyAllows3DecimalDigits"); } }
    public static string ThisFieldOnlyAllowsPositiveDigits { get { return Get("ThisFieldOnlyAllowsPositiveDigits"); } }
    public static string InvalidData { get { return Get("InvalidData"); } }
    public static string Manufacturer { get { return Get("Manufacturer"); } }
    public static string Dealer { get { return Get("Dealer"); } }
    public static string Customer { get { return Get("Customer"); } }
    public static string OpenThe0PriceForm { get { return Get("OpenThe0PriceForm"); } }

    /// <summary>
    /// Every property above calls this, so a key missing from the resources gives null rather than
    /// an exception.
    /// </summary>
    private static string Get(string name) {
      return ResourceManager.GetString(name, Culture);
    }
  }
}
