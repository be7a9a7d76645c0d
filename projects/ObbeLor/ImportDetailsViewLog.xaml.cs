/*
 * Shows the contents of a fixed log file in a window, lets the user save a copy of it through a
 * save dialog, and, when allowed, blank it. The clear button's state comes from the constructor
 * flag but is applied only when the window loads. Clearing empties both the file on disk and the
 * text box, while Save As writes whatever the text box holds at that moment.
 */
using System.IO;
using System.Linq;
using System.Windows;
using System.Windows.Controls;

namespace ObbeLor
{
    /// <summary>
    /// Interaction logic for ImportDetailsViewLog.xaml
    /// </summary>
    public partial class ImportDetailsViewLog : Window
    {
        /// <summary>
        /// Read only in Window_Loaded, so changing it after the window has loaded does not change
        /// the button.
        /// </summary>
        private bool m_bAllowClearLog { get; set; }
        /// <summary>
        /// A relative path, so it is resolved against the process's current working directory.
        /// </summary>
        private string m_sFileName = "DiscountImportLog.txt";

        public ImportDetailsViewLog(bool AllowClearLog)
        {
            InitializeComponent();
            m_bAllowClearLog = AllowClearLog;
        }

        private void Window_Loaded(object sender, RoutedEventArgs e)
        {
            // If the file is missing, the text box keeps its initial content and no message is
            // shown.
            if (File.Exists(m_sFileName))
            {
                using (StreamReader file = new StreamReader(m_sFileName))
                {
                    txtMessage.Text = file.ReadToEnd();
                }
            }

            btnClear.IsEnabled = m_bAllowClearLog;
        }

        private void btnClear_Click(object sender, RoutedEventArgs e)
        {
            if (MessageBox.Show("Please make sure that the log file is saved or all data from the log will be lost.", "Clear Log File",
                MessageBoxButton.OKCancel) == MessageBoxResult.OK)
            {
                // Opening a StreamWriter on a path overwrites the file, or creates it if missing,
                // so writing an empty string leaves a zero-length file.
                using (StreamWriter file = new StreamWriter(m_sFileName))
                {
                    file.Write(string.Empty);
                }

                txtMessage.Text = string.Empty;
            }
        }

        private void btnSaveAs_Click(object sender, RoutedEventArgs e)
        {
            System.Windows.Forms.SaveFileDialog oSaveFileDialog = new System.Windows.Forms.SaveFileDialog();

            oSaveFileDialog.Filter = "Text Files | *.txt";
            oSaveFileDialog.DefaultExt = "txt";
            oSaveFileDialog.FileName = m_sFileName;

            if (oSaveFileDialog.ShowDialog() == System.Windows.Forms.DialogResult.OK)
            {
                using (StreamWriter file = new StreamWriter(oSaveFileDialog.FileName))
                {
                    // Saves the text box contents rather than re-reading the log file.
                    file.Write(txtMessage.Text);
                }
            }
        }
    }
}
