using System.Windows.Forms;

namespace TormeVex
{
	public static partial class ZALDETIABox
	{
		/// <summary>With no icon and no owner; a long text is word-wrapped when wrapText (WeltaRiaEditor.Screens's entry door question assignment).</summary>
		public static DialogResult Show(string text, string caption, MessageBoxButtons buttons, bool wrapText)
		{
			return Show(text, caption, buttons, null, wrapText, null);
		}
	}
}
