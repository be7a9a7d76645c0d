using System.Drawing;
using System.Windows.Forms;

namespace TormeVex
{
	public partial class ZALDETIAMessageBox
	{
		/// <summary>
		/// The message box with an icon beside its text (WeltaRiaEditor.RuleBuilder.UI's rule view, WeltaRiaEditor.Screens's drawing parameter
		/// lookups). The callers pass true as the last argument; none tells its meaning, so the box
		/// keeps nothing of it.
		/// </summary>
		public ZALDETIAMessageBox(string Text, string Caption, MessageBoxButtons Buttons, Icon Icon, bool unused)
			: this(Text, Caption, Buttons)
		{
			if (Icon != null)
			{
				Controls.Add(new PictureBox { Name = "picIcon", Image = Icon.ToBitmap(), Dock = DockStyle.Left, Width = Icon.Width + 20, SizeMode = PictureBoxSizeMode.CenterImage });
			}
		}
	}
}
