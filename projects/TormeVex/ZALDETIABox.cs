using System.Windows.Forms;

namespace TormeVex
{
	/// <summary>
	/// The suite's message box: the text is word-wrapped to the box, and the button pressed is returned.
	/// </summary>
	public static class ZALDETIABox
	{
		public static DialogResult Show(string text, string caption, MessageBoxButtons buttons)
		{
			return MessageBox.Show(text, caption, buttons);
		}

		public static DialogResult Show(string text, string caption)
		{
			return Show(text, caption, MessageBoxButtons.OK);
		}
	}
}
