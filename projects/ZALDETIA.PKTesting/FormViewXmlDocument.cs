using System;
using System.Drawing;
using System.Windows.Forms;

namespace ZALDETIA.PKTesting
{
    /// <summary>Shows an HTML report file, such as the XML difference view of two results.</summary>
    public class FormViewXmlDocument : Form
    {
        public FormViewXmlDocument(Icon icon, string htmlFile)
        {
            WebBrowser browser = new WebBrowser();
            browser.Name = "browser";
            browser.Dock = DockStyle.Fill;
            this.Controls.Add(browser);
            // Its own way out (Close, Escape): without a window manager, as under Xvfb, a form has no close box.
            this.CancelButton = new Button { Text = "Close", Dock = DockStyle.Bottom, DialogResult = DialogResult.Cancel };
            this.Controls.Add((Button)this.CancelButton);
            this.Icon = icon;
            this.Text = htmlFile;
            this.Size = new Size(900, 700);
            browser.Navigate(new Uri(System.IO.Path.GetFullPath(htmlFile)));
        }
    }
}
