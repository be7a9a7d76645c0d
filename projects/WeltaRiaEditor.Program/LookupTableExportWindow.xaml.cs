/*
 * Lets the user pick one or more lookup tables and export them either to a file or to the
 * clipboard. The caller must call Initialize after construction to fill the sorted list, preselect
 * a table and default the destination to file. Export checks three things in order: at least one
 * record, a destination, and a file path when file is chosen. Only then does it close with
 * DialogResult true, after which the caller reads ChosenRecords and ChosenFilePath. Browse
 * suggests a default file name built from the current selection and UseType.
 */
using System.Collections.Generic;
using System.Linq;
using System.Windows;
using System.Windows.Controls;

using Microsoft.Win32;

using TormeVex.NameValue;
using WeltaRiaEditor.TemplatesLogicCore;


namespace WeltaRiaEditor
{
    public partial class LookupTableExportWindow : System.Windows.Window
    {
        private RuleLookupUseTypes UseType { get; set; }

        public LookupTableExportWindow()
        {
            this.InitializeComponent();  // XAML
        }

        public void Initialize(List<NameID> availableTables, NameID selectedTable, RuleLookupUseTypes useType)
        {
            availableTables = new List<NameID>(availableTables);
            var orderedTables = availableTables.OrderBy(x => x.Name);
            UseType = useType;

            // export to file by default
            this.optToFile.IsChecked = true;

            this.listBoxRecords.ItemsSource = orderedTables.ToList();
            // Preselects the caller's table, so an immediate Export returns just that table when
            // it is among the listed items.
            this.listBoxRecords.SelectedItem = selectedTable;
        }

        private bool HasChosenDestination
        {
            // A radio button's IsChecked is a bool?, so comparing with true counts both null and
            // false as unchecked.
            get { return (optToFile.IsChecked == true) || (optToClipboard.IsChecked == true); }
        }

        public string ChosenFilePath
        {
            // Returns null for the clipboard destination, so a caller can treat a non-null path as
            // meaning export to file.
            get { return (optToFile.IsChecked == true) ? txtFile.Text : null; }
        }

        private ExportDestinations ChosenDestination
        {
            // Anything other than file maps to Clipboard, so btnExport_Click checks
            // HasChosenDestination before relying on this.
            get { return (optToFile.IsChecked == true) ? ExportDestinations.File : ExportDestinations.Clipboard; }
        }

        public List<NameID> ChosenRecords
        {
            get
            {
                // Builds a fresh list on every call from the ListBox's SelectedItems; with nothing
                // selected it is empty, never null.
                List<NameID> records = new List<NameID>();
                foreach (NameID item in this.listBoxRecords.SelectedItems)
                {
                    records.Add(item);
                }
                return records;
            }
        }

        private void btnCancel_Click(object sender, RoutedEventArgs e)
        {
            this.DialogResult = false;
            this.Close();
        }

        private void btnExport_Click(object sender, RoutedEventArgs e)
        {
            if (this.ChosenRecords.Count == 0)
            {
                MessageBox.Show("Select at least one lookup table.", this.Title);
                return;
            }

            if (!HasChosenDestination)
            {
                MessageBox.Show("Select a destination.", this.Title);
                return;
            }

            // A path of only spaces counts as missing, so a blank text box cannot get past this
            // check.
            if ((ExportDestinations.File == ChosenDestination) && string.IsNullOrWhiteSpace(this.ChosenFilePath))
            {
                MessageBox.Show(string.Format("Enter the name and path of the file to create, by using the {0} button or typing the file path into the text box.", this.btnBrowse.Content.ToString()), this.Title);
                return;
            }

            this.DialogResult = true;
            this.Close();
        }

        private void btnBrowse_Click(object sender, RoutedEventArgs e)
        {
            SaveFileDialog dialog = new SaveFileDialog();
            dialog.Filter = "XML Documents (.xml)|*.xml|All Files|*.*";
            if (string.IsNullOrWhiteSpace(this.txtFile.Text))
            {
                // With an empty text box the suggested name comes from the records selected right
                // now, which may be none.
                dialog.FileName = LookupTableImportExportManager.GetDefaultExportFileName(ChosenRecords, UseType);
            }
            else
            {
                dialog.FileName = this.txtFile.Text;
            }
            // ShowDialog returns bool?, so a cancelled or closed dialog leaves the text box
            // unchanged.
            if (true == dialog.ShowDialog())
            {
                this.txtFile.Text = dialog.FileName;
            }
        }

        private enum ExportDestinations
        {
            Clipboard,
            File
        }

    }
}
