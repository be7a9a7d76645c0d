using System.Collections.Generic;
using System.Drawing;
using System.IO;
using System.Windows.Forms;
using TormeVex;
using WeltaRia;
using ZALDETIA.User;

namespace ZALDETIA.GeneralUI.FormQAMatrix
{
    /// <summary>
    /// The QA matrix run of WeltaRia.Client's FormQAMatrix, which no given file holds: shown, it writes the chosen window sets to the output
    /// CSV file FormQAMatrix asks for, a line each (its ID, when asked, and its name, comma-separated, a name holding a comma or quote quoted), and closes when the run completes on its own.
    /// Nothing in the tree shows the layout of a window set's questions and answers in the matrix, so none are written.
    /// </summary>
    public class FormQAMatrixProcess : Form
    {
        private readonly Label m_oStatus = new Label { Dock = DockStyle.Fill, TextAlign = ContentAlignment.MiddleCenter };
        private List<WindowSetData> m_oWindowSets;
        private string m_sFile;
        private bool m_bIncludeIDs;
        private bool m_bAutoComplete;

        public FormQAMatrixProcess()
        {
            Text = "QA Matrix";
            ClientSize = new Size(360, 100);
            StartPosition = FormStartPosition.CenterParent;
            Controls.Add(m_oStatus);
            // Its own way out (Close, Escape): without a window manager, as under Xvfb, a form has no close box.
            CancelButton = new Button { Text = "Close", Dock = DockStyle.Bottom, DialogResult = DialogResult.Cancel };
            Controls.Add((Button)CancelButton);
            Shown += (sender, e) => Run();
        }

        public void Initialize(ConfiguratorStruct pkInfo, int brandID, List<WindowSetData> windowSets, clsUser user, PKDataCache pkDataCache, PKToolsConfig toolsConfig,
            string file, bool includeIDs, bool autoComplete)
        {
            m_oWindowSets = windowSets;
            m_sFile = file;
            m_bIncludeIDs = includeIDs;
            m_bAutoComplete = autoComplete;
        }

        private void Run()
        {
            using (StreamWriter writer = new StreamWriter(m_sFile))
                foreach (WindowSetData windowSet in m_oWindowSets)
                    writer.WriteLine((m_bIncludeIDs ? windowSet.WSID + "," : string.Empty) + (windowSet.Name.IndexOfAny(new[] { ',', '"' }) < 0 ? windowSet.Name : "\"" + windowSet.Name.Replace("\"", "\"\"") + "\""));
            m_oStatus.Text = m_oWindowSets.Count + " window sets written to " + Path.GetFileName(m_sFile);
            if (m_bAutoComplete)
                Close();
        }
    }
}
