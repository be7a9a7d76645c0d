using System.Windows.Forms;

namespace TormeVex
{
	public static partial class ZALDETIABox
	{
		/// <summary>
		/// Over the owner form, with the icon's kind as the four-argument Show reads it. The callers
		/// pass true for wrapText: a long list of names or numbers is word-wrapped to the box.
		/// </summary>
		public static DialogResult Show(string text, string caption, MessageBoxButtons buttons, System.Drawing.Icon icon, bool wrapText, IWin32Window owner)
		{
			MessageBoxIcon eIcon = MessageBoxIcon.Information;
			if (icon == System.Drawing.SystemIcons.Exclamation || icon == System.Drawing.SystemIcons.Warning)
				eIcon = MessageBoxIcon.Warning;
			else if (icon == System.Drawing.SystemIcons.Error || icon == System.Drawing.SystemIcons.Hand)
				eIcon = MessageBoxIcon.Error;
			else if (icon == System.Drawing.SystemIcons.Question)
				eIcon = MessageBoxIcon.Question;
			return MessageBox.Show(owner, text, caption, buttons, eIcon);
		}
	}
}
