/*
 * Builds its whole layout in OnLoad from properties set beforehand, so Buttons, Caption,
 * MessageText and MessageIcon must be assigned before it is shown. Every button closes with
 * DialogResult.OK, so ClickedButtonText is what tells them apart.
 */
using System;
using System.Drawing;
using System.Windows.Forms;

namespace CydeTro
{
    /// <summary>A message box with the buttons named in Buttons; ClickedButtonText is the text of the one clicked (null when closed without one).</summary>
    public class dlgMessageBox : Form
    {
        public string[] Buttons { get; set; } = new[] { "OK" };
        public Icon MessageIcon { get; set; }
        public string Caption { get; set; }
        public string MessageText { get; set; }
        public string ClickedButtonText { get; private set; }

        protected override void OnLoad(EventArgs e)
        {
            Text = Caption;
            FormBorderStyle = FormBorderStyle.FixedDialog;
            MaximizeBox = MinimizeBox = false;
            StartPosition = FormStartPosition.CenterParent;
            AutoSize = true;
            AutoSizeMode = AutoSizeMode.GrowAndShrink;
            FlowLayoutPanel oButtons = new FlowLayoutPanel { Dock = DockStyle.Bottom, AutoSize = true, FlowDirection = FlowDirection.RightToLeft };
            // The panel flows right to left, so adding from the last entry keeps the array's order
            // on screen: for {"Yes", "No"}, "No" goes in first at the right and "Yes" lands left
            // of it.
            for (int i = Buttons.Length - 1; i >= 0; i--)
            {
                Button oButton = new Button { Text = Buttons[i], AutoSize = true, DialogResult = DialogResult.OK };
                oButton.Click += (s, a) => ClickedButtonText = ((Button)s).Text;
                oButtons.Controls.Add(oButton);
            }
            // The 56-pixel left padding clears the icon drawn at 12,12.
            Controls.Add(new Label { Text = MessageText, AutoSize = true, MaximumSize = new Size(500, 0), Padding = new Padding(MessageIcon == null ? 12 : 56, 12, 12, 12), Dock = DockStyle.Top });
            Controls.Add(oButtons);
            if (MessageIcon != null)
                Controls.Add(new PictureBox { Image = MessageIcon.ToBitmap(), Location = new Point(12, 12), Size = MessageIcon.Size });
            base.OnLoad(e);
        }
    }
}
