using System.Globalization;

namespace TormeVex
{
	/// <summary>
	/// Helpers over strings. In no part; written from its caller, WeltaRiaEditor.Screens's pricing profile screen,
	/// which heads a message box with a lower-case text in title case.
	/// </summary>
	public static class StringExtensions
	{
		/// <summary>The text with each word's first letter upper case, in the current culture.</summary>
		public static string ToTitleCase(this string text)
		{
			return CultureInfo.CurrentCulture.TextInfo.ToTitleCase(text);
		}
	}
}
