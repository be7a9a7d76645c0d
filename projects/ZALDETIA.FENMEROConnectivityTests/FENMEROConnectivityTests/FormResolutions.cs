/*
 * Shows the resolutions for a failed connectivity test, one per tab. The constructor fills the
 * error and test labels from the test, then AddResolutions grows the designer's single tab to
 * match the list and fills each tab's text box.
 */
using System.Windows.Forms;

namespace FENMEROConnectivityTests
{
    /// <summary>
    /// Fills the resolution information depending on what the user failed on.
    /// </summary>
    public partial class FormResolutions : Form
    {
        public FormResolutions(ZALDETIA.FENMEROConnectivityTests.IConnectivityTest connectivityTest, System.Collections.Generic.List<string> listResolutions)
        {
            InitializeComponent();

            lblTitleError.Text = string.Format(FENMEROConnectivityTestsResources.Strings.FormResolutionsTitleErrorNum, connectivityTest.ErrorCode.ToString());
            lblTestPerformed.Text = connectivityTest.TestPerformed;
            AddResolutions(listResolutions);
        }

        private void AddResolutions(System.Collections.Generic.List<string> listResolutions)
        {
            //Display all dynamic tabs
            for (int index = 2; index <= listResolutions.Count; index++)
            {
                // Counting from 2 adds one page fewer than the list holds, since the designer
                // already supplies the first page; three resolutions give two new pages, three in
                // all.
                TabPage tabDynamic = new TabPage();
                TextBox textbox = new TextBox();
                tabDynamic.Controls.Add(textbox);
                textbox.Multiline = true;
                textbox.ReadOnly = true;
                textbox.Dock = DockStyle.Fill;
                tabControl1.TabPages.Add(tabDynamic);
            }

            //Add the text
            for (int index = 0; index < listResolutions.Count; index++)
            {
                // Every page's first control is its TextBox, both on the designer page and on
                // added pages. Bare "\n" becomes Environment.NewLine so the text box shows the
                // line breaks.
                tabControl1.TabPages[index].Text = string.Format(FENMEROConnectivityTestsResources.Strings.FormResolutionsTabTitle, (index + 1).ToString());
                ((TextBox)tabControl1.TabPages[index].Controls[0]).Text = listResolutions[index].Replace("\n", System.Environment.NewLine);
            }
        }

        private void butClose_Click(object sender, System.EventArgs e)
        {
            this.Close();
        }
    }
}
