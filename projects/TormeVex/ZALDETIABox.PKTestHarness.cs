using System.Windows.Forms;

namespace TormeVex
{
	public static partial class ZALDETIABox
	{
		/// <summary>With OK alone and no owner; a long text is word-wrapped when wrapText (WeltaRia.PKTestHarness's update results).</summary>
		public static DialogResult Show(string text, string caption, bool wrapText)
		{
			return Show(text, caption, MessageBoxButtons.OK, null, wrapText, null);
		}
	}
}
