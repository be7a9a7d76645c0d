using System.Globalization;

namespace TormeVex
{
    /// <summary>Conversions of the texts shown on screen.</summary>
    public static partial class MyUtilities
    {
        /// <summary>A currency amount as the current culture writes it ("$12.35", "(1.00)") as a number.</summary>
        public static double CurrencyToDouble(string text)
        {
            return double.Parse(text, NumberStyles.Currency, CultureInfo.CurrentCulture);
        }
    }
}
