/*
 * Read-only windows of the harness: a log viewer, a line-by-line comparison of two saved result
 * files, and an about box. Each fills its client area with one docked control and adds the shared
 * Close button last, so the Bottom-docked button is laid out first and the filling control takes
 * the space that remains.
 */
using System;
using System.Data.SqlClient;
using System.Drawing;
using System.IO;
using System.Reflection;
using System.Windows.Forms;

namespace WeltaRia.PKTestHarness
{
    /// <summary>The log of a My Build run or a line import, read-only.</summary>
    public class FormViewMyBuildLog : Form
    {
        public FormViewMyBuildLog(Icon icon, string log)
        {
            Icon = icon;
            Text = "Log";
            ClientSize = new Size(640, 420);
            StartPosition = FormStartPosition.CenterParent;
            // WordWrap off keeps each log line on one row, with the horizontal scroll bar for long
            // lines.
            Controls.Add(new TextBox { Multiline = true, ReadOnly = true, ScrollBars = ScrollBars.Both, WordWrap = false, Dock = DockStyle.Fill, Text = log });
            HarnessWindows.AddClose(this);
        }
    }

    /// <summary>
    /// Two saved test results side by side, line by line: the lines that differ are marked, so the
    /// runs are compared at a glance.
    /// </summary>
    public class FormCompareTestResults : Form
    {
        public FormCompareTestResults(string fileA, string fileB)
        {
            Text = Path.GetFileName(fileA) + " / " + Path.GetFileName(fileB);
            ClientSize = new Size(900, 560);
            StartPosition = FormStartPosition.CenterParent;
            ListView list = new ListView { View = View.Details, FullRowSelect = true, Dock = DockStyle.Fill };
            list.Columns.Add("Line", 50);
            list.Columns.Add(Path.GetFileName(fileA), 420);
            list.Columns.Add(Path.GetFileName(fileB), 420);
            // Both files are read whole; a missing or unreadable file throws here, before the
            // window is shown.
            string[] a = File.ReadAllLines(fileA);
            string[] b = File.ReadAllLines(fileB);
            // Runs to the longer file's length; the shorter side reads as empty past its end, so
            // with 3 lines against 5, rows 4 and 5 show an empty left cell and are marked unless
            // the right line is empty too.
            for (int i = 0; i < Math.Max(a.Length, b.Length); i++)
            {
                string left = i < a.Length ? a[i] : string.Empty;
                string right = i < b.Length ? b[i] : string.Empty;
                ListViewItem item = new ListViewItem(new[] { (i + 1).ToString(), left, right });
                // Ordinal string comparison: a difference in case or whitespace alone marks the
                // row.
                if (left != right)
                {
                    item.BackColor = Color.MistyRose;
                }
                list.Items.Add(item);
            }
            Controls.Add(list);
            HarnessWindows.AddClose(this);
        }
    }

    /// <summary>The tool's name and version, the catalog it works on and the help logo.</summary>
    public class FormAbout : Form
    {
        private readonly Label m_oText = new Label { Dock = DockStyle.Fill, Padding = new Padding(12) };
        private readonly PictureBox m_oLogo = new PictureBox { Dock = DockStyle.Top, Height = 80, SizeMode = PictureBoxSizeMode.Zoom };

        public FormAbout()
        {
            ClientSize = new Size(420, 220);
            FormBorderStyle = FormBorderStyle.FixedDialog;
            StartPosition = FormStartPosition.CenterParent;
            MinimizeBox = MaximizeBox = false;
            Controls.Add(m_oText);
            Controls.Add(m_oLogo);
            HarnessWindows.AddClose(this);
        }

        /// <summary>Shows the application's name and version, the catalog's server and database, and the logo file when it exists.</summary>
        public void InitializeForPKTools(string connectionString, string applicationName, string helpLogo)
        {
            Text = applicationName;
            string catalog = string.Empty;
            if (!string.IsNullOrEmpty(connectionString))
            {
                // Parsing throws on a malformed string; for "Data Source=srv;Initial Catalog=db"
                // the line reads "srv / db". A null or empty string leaves the line blank.
                SqlConnectionStringBuilder builder = new SqlConnectionStringBuilder(connectionString);
                catalog = builder.DataSource + " / " + builder.InitialCatalog;
            }
            // GetEntryAssembly can return null, in which case the text after "Version " is left
            // empty.
            m_oText.Text = applicationName + Environment.NewLine + "Version " + Assembly.GetEntryAssembly()?.GetName().Version
                + Environment.NewLine + catalog;
            if (!string.IsNullOrEmpty(helpLogo) && File.Exists(helpLogo))
            {
                m_oLogo.Image = Image.FromFile(helpLogo);
            }
        }
    }
}
