using System.Collections.Generic;
using System.Drawing;
using System.Windows.Forms;

namespace TormeVex
{
	/// <summary>
	/// The suite's message box with buttons of its own: each button shows its help text beside it,
	/// and Show returns the Value of the button pressed (null when the box is closed otherwise).
	/// </summary>
	public class FENMEROMessageBox
	{
		private readonly List<FENMEROMessageBoxButton> m_oButtons = new List<FENMEROMessageBoxButton>();

		public string Caption { get; set; }
		public string Text { get; set; }
		/// <summary>The box's window icon.</summary>
		public Icon FormIcon { get; set; }
		/// <summary>The kind of message; the box shows no icon of its own for it.</summary>
		public StandardMessageBoxIcons Icon { get; set; }

		public void AddButton(FENMEROMessageBoxButton Button)
		{
			m_oButtons.Add(Button);
		}

		public string Show()
		{
			string sResult = null;
			using (Form box = new Form())
			{
				box.Text = Caption;
				if (FormIcon != null) box.Icon = FormIcon;
				box.FormBorderStyle = FormBorderStyle.FixedDialog;
				box.StartPosition = FormStartPosition.CenterScreen;
				box.MinimizeBox = box.MaximizeBox = false;
				box.ShowInTaskbar = false;
				TableLayoutPanel table = new TableLayoutPanel { Dock = DockStyle.Fill, ColumnCount = 2, AutoSize = true, Padding = new Padding(8) };
				Label message = new Label { Text = Text, AutoSize = true, MaximumSize = new Size(460, 0), Margin = new Padding(3, 3, 3, 12) };
				table.Controls.Add(message, 0, 0);
				table.SetColumnSpan(message, 2);
				foreach (FENMEROMessageBoxButton oButton in m_oButtons)
				{
					FENMEROMessageBoxButton oThis = oButton;
					Button button = new Button { Text = oButton.Text, AutoSize = true, Name = oButton.Value };
					button.Click += (sender, e) => { sResult = oThis.Value; box.Close(); };
					if (oButton.IsCancelButton)
					{
						box.CancelButton = button;
					}
					table.Controls.Add(button);
					table.Controls.Add(new Label { Text = oButton.HelpText, AutoSize = true, MaximumSize = new Size(340, 0) });
				}
				box.Controls.Add(table);
				box.AutoSize = true;
				box.AutoSizeMode = AutoSizeMode.GrowAndShrink;
				box.ShowDialog();
			}
			return sResult;
		}
	}
}
