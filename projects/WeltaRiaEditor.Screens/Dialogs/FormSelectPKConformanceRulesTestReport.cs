using System.Drawing;
using System.Windows.Forms;
using ZALDETIA.ApplicationObject;

namespace WeltaRiaEditor
{
    /// <summary>The conformance run's test report: the results it is handed (the test session's XML), to be read or saved.</summary>
    public class FormSelectPKConformanceRulesTestReport : Form
    {
        public FormSelectPKConformanceRulesTestReport(Icon icon, EditorAppObject appObject, clsApplicationObject brabeRenAppObject, string testResults)
        {
            Text = "Conformance Rules Test Report";
            Icon = icon;
            ClientSize = new Size(640, 480);
            StartPosition = FormStartPosition.CenterParent;
            var txtResults = new TextBox { Name = "txtResults", Dock = DockStyle.Fill, Multiline = true, ReadOnly = true, ScrollBars = ScrollBars.Both, Text = testResults };
            var btnOK = new Button { Text = "OK", DialogResult = DialogResult.OK, Dock = DockStyle.Bottom };
            Controls.Add(txtResults);
            Controls.Add(btnOK);
            AcceptButton = btnOK;
        }
    }
}
