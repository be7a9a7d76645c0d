/*
 * Asks the user where lookup tables should be imported from (files or clipboard) and what to do
 * with them (add new, replace by name, replace the selected table). The caller must call
 * Initialize after construction. It preselects the clipboard source when the clipboard text
 * contains the lookup-tables XML marker, and otherwise the files source. No action is preselected,
 * so the user must choose one. File paths live one per line in txtFiles; Browse appends to it, and
 * Import checks every path and the single-file limit before closing with DialogResult true. The
 * caller then reads ChosenAction and ChosenFilePaths or ChosenFilePath.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Windows;
using System.Windows.Controls;

using Microsoft.Win32;


namespace WeltaRiaEditor
{
    public partial class LookupTableImportWindow : System.Windows.Window
    {

        public LookupTableImportWindow()
        {
            this.InitializeComponent();  // XAML
        }

        public void Initialize(bool canReplaceSelected)
        {
            // This only disables the option and does not uncheck it.
            this.optReplaceSelected.IsEnabled = canReplaceSelected;
            if (ClipboardHasLookupTablesXML())
            {
                this.optFromClipboard.IsChecked = true;
            }
            else
            {
                this.optFromFiles.IsChecked = true;
            }
        }

        private bool ClipboardHasLookupTablesXML()
        {
            string clipText = null;
            try
            {
                // Any exception from reading the clipboard is swallowed, so the dialog still opens
                // and falls back to the files source.
                clipText = Clipboard.GetText();
            }
            catch
            { }
            // This is a substring test, not XML parsing: any text containing the marker counts.
            return !string.IsNullOrEmpty(clipText) && (clipText.Contains("<PKLookupTables"));
        }

        private bool HasChosenAction
        {
            // Because Initialize sets no action, this stays false until the user clicks one of the
            // three options.
            get { return (this.optAddNew.IsChecked == true) || (this.optReplaceByName.IsChecked == true) || (this.optReplaceSelected.IsChecked == true); }
        }

        private bool HasChosenSource
        {
            get { return (this.optFromFiles.IsChecked == true) || (this.optFromClipboard.IsChecked == true); }
        }

        // This is SingleSelected specifically
        public string ChosenFilePath
        {
            get
            {
                string[] paths = ChosenFilePaths;
                // Takes the first non-empty line, or null for the clipboard source or when no
                // lines remain.
                return (paths != null) && (paths.Length > 0) ? paths[0] : null;
            }
        }

        public string[] ChosenFilePaths
        {
            get
            {
                if (this.optFromFiles.IsChecked == true)
                {
                    List<string> list = new List<string>();
                    // Splitting on both CR and LF with RemoveEmptyEntries turns
                    // "a.xml\r\n\r\nb.xml\r\n" into ["a.xml", "b.xml"]. Lines holding only spaces
                    // are kept and later fail the existence check.
                    foreach (string filePath in this.txtFiles.Text.Split(new []{'\r', '\n'}, StringSplitOptions.RemoveEmptyEntries))
                    {
                        list.Add(filePath);
                    }
                    return list.ToArray();
                }
                // Returns null rather than an empty array when the clipboard is the source.
                return null;
            }
        }

        public LookupTableImportActions ChosenAction
        {
            get
            {
                // Options are tested in this priority order, and AddNew is the fallback when none
                // is checked; btnImport_Click rules out that case with HasChosenAction first.
                return (this.optReplaceSelected.IsChecked == true) ? LookupTableImportActions.ReplaceSingleSelected :
                       (this.optReplaceByName.IsChecked == true) ? LookupTableImportActions.ReplaceMultipleByName :
                       LookupTableImportActions.AddNew;
            }
        }

        private LookupTableImportSources ChosenSource
        {
            get
            {
                return (this.optFromFiles.IsChecked == true) ? LookupTableImportSources.Files : LookupTableImportSources.Clipboard;
            }
        }

        private void btnCancel_Click(object sender, RoutedEventArgs e)
        {
            this.DialogResult = false;
            this.Close();
        }

        private void btnImport_Click(object sender, RoutedEventArgs e)
        {
            if (!HasChosenAction || !HasChosenSource)
            {
                MessageBox.Show("Select an action and a source.", this.Title);
                return;
            }

            if (this.ChosenSource == LookupTableImportSources.Files)
            {
                // This is not null here, because ChosenSource is Files only when optFromFiles is
                // checked, the same condition ChosenFilePaths tests.
                string[] filePaths = this.ChosenFilePaths;
                if (filePaths.Length == 0)
                {
                    MessageBox.Show(string.Format("Select at least one file to import, by using the {0} button or typing the file path into the text box.", this.btnBrowse.Content.ToString()), this.Title);
                    return;
                }
                foreach (string filePath in filePaths)
                {
                    // Existence is checked only at click time, and the first missing path stops
                    // the import.
                    if (!File.Exists(filePath))
                    {
                        MessageBox.Show(string.Format("File not found: {0}. Correct the file paths before continuing.", filePath), this.Title);
                        return;
                    }
                }
                // Replacing the single selected table takes exactly one file, so several lines are
                // rejected for that action.
                if (filePaths.Length > 1 && ChosenAction == LookupTableImportActions.ReplaceSingleSelected)
                {
                    MessageBox.Show(string.Format("The {0} action does not support multiple files. Remove all but one line from the files box and try again.", optReplaceSelected.Content.ToString()), this.Title);
                    return;
                }
            }

            this.DialogResult = true;
            this.Close();
        }

        private void btnBrowse_Click(object sender, RoutedEventArgs e)
        {
            OpenFileDialog dialog = new OpenFileDialog();
            dialog.Filter = "XML Documents (.xml)|*.xml|All Files|*.*";
            dialog.Multiselect = true;

            if (true == dialog.ShowDialog())
            {
                // each file on a new row in the files text box
                foreach (string filePath in dialog.FileNames)
                {
                    // A newline is added only when the box already has text, so new files go after
                    // existing entries on their own rows; duplicates are not removed.
                    if (txtFiles.Text.Length > 0) txtFiles.AppendText(Environment.NewLine);
                    txtFiles.AppendText(filePath);
                }
            }
        }

        public enum LookupTableImportActions
        {
            AddNew,
            ReplaceSingleSelected,
            ReplaceMultipleByName
        };

        private enum LookupTableImportSources
        {
            Clipboard,
            Files
        }
    }
}
