using System.Collections.Generic;
using System.Drawing;
using System.Globalization;
using System.Windows.Forms;

namespace WeltaRiaEditor
{
    /// <summary>
    /// The translations screen's import or export dialog: the tables and cultures it is handed, to be ticked. No given file
    /// says what it reads or writes, so it moves nothing (README).
    /// </summary>
    public class FormTranslationsImportExport : Form
    {
        public FormTranslationsImportExport(List<TranslationTables> tables, List<CultureInfo> cultures, bool import, string pplusConnectionString, string braberenConnectionString)
        {
            Text = import ? "Import Translations" : "Export Translations";
            ClientSize = new Size(480, 360);
            StartPosition = FormStartPosition.CenterParent;
            var clbTables = new CheckedListBox { Name = "clbTables", Dock = DockStyle.Left, Width = 240, CheckOnClick = true };
            var clbCultures = new CheckedListBox { Name = "clbCultures", Dock = DockStyle.Fill, CheckOnClick = true };
            foreach (TranslationTables table in tables ?? new List<TranslationTables>())
                clbTables.Items.Add(table);
            foreach (CultureInfo culture in cultures ?? new List<CultureInfo>())
                clbCultures.Items.Add(culture);
            var btnClose = new Button { Text = "Close", DialogResult = DialogResult.Cancel, Dock = DockStyle.Bottom };
            Controls.Add(clbCultures);
            Controls.Add(clbTables);
            Controls.Add(btnClose);
            CancelButton = btnClose;
        }
    }
}
