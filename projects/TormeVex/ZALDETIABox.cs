using System.Windows.Forms;

namespace TormeVex
{
	/// <summary>
	/// The suite's message box: the text is word-wrapped to the box, and the button pressed is returned.
	/// </summary>
	public static partial class ZALDETIABox
	{
		public static DialogResult Show(string text, string caption, MessageBoxButtons buttons)
		{
			return MessageBox.Show(text, caption, buttons);
		}

		/// <summary>With the icon's kind: SystemIcons.Exclamation shows a warning, Error and Hand an error, Question a question, others information.</summary>
		public static DialogResult Show(string text, string caption, MessageBoxButtons buttons, System.Drawing.Icon icon)
		{
			MessageBoxIcon eIcon = MessageBoxIcon.Information;
			if (icon == System.Drawing.SystemIcons.Exclamation || icon == System.Drawing.SystemIcons.Warning)
				eIcon = MessageBoxIcon.Warning;
			else if (icon == System.Drawing.SystemIcons.Error || icon == System.Drawing.SystemIcons.Hand)
				eIcon = MessageBoxIcon.Error;
			else if (icon == System.Drawing.SystemIcons.Question)
				eIcon = MessageBoxIcon.Question;
			return MessageBox.Show(text, caption, buttons, eIcon);
		}

		public static DialogResult Show(string text, string caption)
		{
			return Show(text, caption, MessageBoxButtons.OK);
		}
	}
}
