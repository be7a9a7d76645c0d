/*
 * Holds a line-data object and a show-UI flag, both set once in the constructor and read-only
 * afterwards, as the state for one name-value import.
 */
using System.Windows.Forms;

using TormeVex;

namespace WeltaRia.PKTestHarness
{
    public partial class FormNewTestHarness : Form
    {
        /// <summary>
        /// State structure for importing name-values
        /// </summary>
        private class NameValueImportParams
        {
            public NameValueImportParams(FENMEROLineData lineData, bool showUI)
            {
                LineData = lineData;
                ShowUI = showUI;
            }

            public FENMEROLineData LineData { get; }
            public bool ShowUI { get; }
        }
    }
}
