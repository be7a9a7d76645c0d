/*
 * Shows a dialog with two checked lists, one of translation tables and one of locales, plus a file
 * path, and on OK either exports or imports translations. Export loads each ticked table and
 * locale pair from the server, names a copy of its first table "Table.locale" and writes all
 * copies with their schema to one XML file. Import reads such a file and saves each ticked pair it
 * finds under that same name. btnOK_Click reports the row count either path returns and closes the
 * dialog with OK only on success.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Drawing;
using System.Globalization;
using System.Windows.Forms;
using TormeVex;
using WeltaRia;
using TranslationTables = WeltaRia.TranslationTables;
using ZALDETIA.ApplicationObject;
using ZALDETIA.AdministrativeUI.AdministrativeUIresources;

namespace ZALDETIA.AdministrativeUI
{
    /// <summary>
    /// Exports the translations of the ticked tables in the ticked locales to one XML file (a data
    /// set with a table per table and locale, named "Table.locale"), or imports such a file and
    /// saves its rows through the server data access, as the translation editor saves its edits.
    /// </summary>
    public class FormTranslationsImportExport : Form
    {
        /// <summary>
        /// Set once in the constructor; it picks the file dialog type, the button and title
        /// wording, and whether OK runs Import or Export.
        /// </summary>
        private readonly bool m_bImport;
        private readonly clsApplicationObject m_oAppObject;
        private readonly CheckedListBox lstTables = new CheckedListBox { Name = "lstTables", CheckOnClick = true };
        private readonly CheckedListBox lstCultures = new CheckedListBox { Name = "lstCultures", CheckOnClick = true };
        private readonly TextBox txtFile = new TextBox { Name = "txtFile" };

        public FormTranslationsImportExport(List<TranslationTables> tables, List<CultureInfo> cultures, bool import, Icon icon, clsApplicationObject appObject)
        {
            m_bImport = import;
            m_oAppObject = appObject;
            Icon = icon;
            Text = import ? Strings.ImportTranslations : Strings.ExportTranslations;
            ClientSize = new Size(460, 330);
            foreach (TranslationTables table in tables)
            {
                // Every table and locale starts out ticked.
                lstTables.Items.Add(table, true);
            }
            foreach (CultureInfo culture in cultures)
            {
                lstCultures.Items.Add(culture, true);
            }
            // Only the displayed text changes; the items stay CultureInfo objects, which Export
            // and Import cast back from CheckedItems.
            lstCultures.Format += (sender, e) => e.Value = ((CultureInfo)e.ListItem).DisplayName;
            lstTables.SetBounds(12, 12, 210, 240);
            lstCultures.SetBounds(238, 12, 210, 240);
            txtFile.SetBounds(12, 262, 355, 20);
            Button btnBrowse = new Button { Name = "btnBrowse", Text = "...", Bounds = new Rectangle(373, 260, 75, 24) };
            btnBrowse.Click += btnBrowse_Click;
            Button btnOK = new Button { Name = "btnOK", Text = import ? Strings.Import : Strings.Export, Bounds = new Rectangle(292, 296, 75, 24) };
            btnOK.Click += btnOK_Click;
            // Together with CancelButton below, this closes the modal dialog with Cancel, also on
            // Escape, without a click handler.
            Button btnCancel = new Button { Name = "btnCancel", Text = "Cancel", Bounds = new Rectangle(373, 296, 75, 24), DialogResult = DialogResult.Cancel };
            Controls.AddRange(new Control[] { lstTables, lstCultures, txtFile, btnBrowse, btnOK, btnCancel });
            CancelButton = btnCancel;
        }

        private void btnBrowse_Click(object sender, EventArgs e)
        {
            // Import picks an existing file to open, while export picks a file name to save to.
            using (FileDialog dialog = m_bImport ? (FileDialog)new OpenFileDialog() : new SaveFileDialog())
            {
                dialog.Filter = "XML (*.xml)|*.xml";
                if (dialog.ShowDialog(this) == DialogResult.OK)
                {
                    txtFile.Text = dialog.FileName;
                }
            }
        }

        private void btnOK_Click(object sender, EventArgs e)
        {
            // With no file or nothing ticked, the dialog stays open and nothing is read or
            // written.
            if (txtFile.Text.Length == 0 || lstTables.CheckedItems.Count == 0 || lstCultures.CheckedItems.Count == 0)
            {
                ZALDETIABox.Show(Strings.ChooseTablesLocalesAndAFile, Strings.InvalidCriteria);
                return;
            }
            try
            {
                // On any exception the message is shown and DialogResult stays unset, so the
                // dialog remains open. Import may already have saved the pairs handled before the
                // failure.
                int count = m_bImport ? Import() : Export();
                ZALDETIABox.Show(string.Format(m_bImport ? Strings.TranslationsImported : Strings.TranslationsExported, count), Text);
                DialogResult = DialogResult.OK;
            }
            catch (Exception ex)
            {
                ZALDETIABox.Show(ex.Message, Strings.Error);
            }
        }

        /// <summary>Writes each ticked table in each ticked locale; returns the number of rows written.</summary>
        private int Export()
        {
            DataSet file = new DataSet("Translations");
            int rows = 0;
            foreach (TranslationTables table in lstTables.CheckedItems)
            {
                foreach (CultureInfo culture in lstCultures.CheckedItems)
                {
                    // Only the first table of the returned set is kept.
                    DataSet data = m_oAppObject.RemoteDataAccessSQL.LoadTranslationData(table.ToString(), Translator.GetKeyColumnForTranslationTable(table), Translator.GetTranslationColumnsForTable(table), culture);
                    // A DataTable can belong to only one DataSet, so adding data.Tables[0] itself
                    // to file would throw; the copy is added instead.
                    DataTable copy = data.Tables[0].Copy();
                    // For example, a table shown as "Items" with culture de-DE gives
                    // "Items.de-DE". Import looks tables up by exactly this name.
                    copy.TableName = table + "." + culture.Name;
                    file.Tables.Add(copy);
                    rows += copy.Rows.Count;
                }
            }
            // The schema is written into the file so that ReadSchema on import restores the column
            // types.
            file.WriteXml(txtFile.Text, XmlWriteMode.WriteSchema);
            return rows;
        }

        /// <summary>Saves the file's tables whose table and locale are ticked; returns the number of rows saved.</summary>
        private int Import()
        {
            DataSet file = new DataSet();
            file.ReadXml(txtFile.Text, XmlReadMode.ReadSchema);
            int rows = 0;
            foreach (TranslationTables table in lstTables.CheckedItems)
            {
                foreach (CultureInfo culture in lstCultures.CheckedItems)
                {
                    // The indexer returns null for a missing name, so ticked pairs absent from the
                    // file are skipped. Tables in the file whose pair is not ticked are ignored.
                    DataTable data = file.Tables[table + "." + culture.Name];
                    if (data != null)
                    {
                        m_oAppObject.RemoteDataAccessSQL.SaveTranslationData(table.ToString(), data, Translator.GetKeyColumnForTranslationTable(table), Translator.GetTranslationColumnsForTable(table), culture);
                        rows += data.Rows.Count;
                    }
                }
            }
            return rows;
        }
    }
}
