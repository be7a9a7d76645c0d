using System;
using System.Collections.Generic;
using System.Data;
using System.Drawing;
using System.Globalization;
using System.IO;
using System.IO.Compression;
using System.Linq;
using System.Text;
using System.Windows.Forms;

namespace WeltaRiaEditor
{
    /// <summary>
    /// The progress window that the editor's FormNomenclatureEntryPoint shows to back up or restore the nomenclature data
    /// (written from its calls and the data access's two nomenclature table members): a backup reads
    /// the nomenclature tables through the data access and writes each as a CSV file into the zip file chosen; a
    /// restore reads the zip's CSV files back and hands them to the data access to import, and raises
    /// NomenclatureMappingDataRestoredSuccessfully when the import succeeds. The data access's messages are listed
    /// as they come; Close is offered once the work ends.
    /// </summary>
    public class FormNomenclatureDataBackupRestoreProgressReporter : Form
    {
        /// <summary>The tables that hold the nomenclatures' versions, questions, answers and mappings, as the data access's SQL names them.</summary>
        private static readonly string[] NOMENCLATURE_TABLES =
        {
            "NomenclatureVersions", "NomenclatureQuestions", "NomenclatureAnswers", "NomenclatureVersionsToWindowsets",
            "NomenclatureTreeNodesToAnswers", "NomenclatureMappingRules", "NomenclatureMappingRulesToAnswers",
            "NomenclatureMappingRulesToGrilleApps", "NomenclatureMappingRulesToGrillePatterns", "NomenclatureMappingRulesToLayoutAnswers",
            "NomenclatureMappingRulesToTemplates", "NomenclatureMappingRulesToWindowSets", "NomenclatureMappingRulesToWrappingAnswers",
        };

        private const string CSV_EXTENSION = ".csv";
        private readonly EditorAppObject m_oAO;
        private readonly string m_sPath;
        private readonly bool m_bBackup;
        private readonly ListBox lstProgress = new ListBox { Name = "lstProgress", Dock = DockStyle.Fill, IntegralHeight = false };
        private readonly Button btnClose = new Button { Name = "btnClose", Text = "Close", Size = new Size(75, 23), Enabled = false, DialogResult = DialogResult.OK };

        public event EventHandler NomenclatureMappingDataRestoredSuccessfully;

        public FormNomenclatureDataBackupRestoreProgressReporter(EditorAppObject ao, string path, bool backup)
        {
            m_oAO = ao;
            m_sPath = path;
            m_bBackup = backup;
            Text = backup ? "Backup Nomenclature Data" : "Restore Nomenclature Data";
            if (m_oAO != null && m_oAO.AppIcon != null)
                Icon = m_oAO.AppIcon;
            StartPosition = FormStartPosition.CenterParent;
            ClientSize = new Size(520, 320);
            Panel pnlBottom = new Panel { Dock = DockStyle.Bottom, Height = 36 };
            btnClose.Location = new Point(433, 6);
            pnlBottom.Controls.Add(btnClose);
            Controls.Add(lstProgress);
            Controls.Add(pnlBottom);
            // The window can't be closed while the work runs.
            FormClosing += (s, e) => e.Cancel = !btnClose.Enabled;
        }

        protected override async void OnShown(EventArgs e)
        {
            base.OnShown(e);
            await RunAsync();
        }

        private async System.Threading.Tasks.Task RunAsync()
        {
            IProgress<string> progress = new Progress<string>(Report);
            string connectionString = m_oAO.Config == null ? null : m_oAO.Config.PPlusConnectionString;
            try
            {
                if (m_bBackup)
                {
                    Dictionary<string, DataTable> tables = await m_oAO.DataAccess.GetDataFromNomenclatureTablesAsync(connectionString, NOMENCLATURE_TABLES, progress);
                    WriteZip(tables);
                    Report("The nomenclature data was saved to " + m_sPath + ".");
                }
                else
                {
                    List<ProcessCSVFileOperationResult> inputs = ReadZip();
                    ImportNomenclatureDataIntoDbOperationResult result = await m_oAO.DataAccess.ImportNomenclatureDataIntoDbAsync(connectionString, inputs, progress);
                    if (!string.IsNullOrEmpty(result.Message))
                        Report(result.Message);
                    if (result.Success)
                    {
                        Report("The nomenclature data was restored from " + m_sPath + ".");
                        NomenclatureMappingDataRestoredSuccessfully?.Invoke(this, EventArgs.Empty);
                    }
                    else
                    {
                        Report("The nomenclature data was not restored.");
                    }
                }
            }
            catch (Exception ex)
            {
                Report("Error: " + ex.Message);
            }
            btnClose.Enabled = true;
        }

        private void Report(string message)
        {
            lstProgress.Items.Add(message);
            lstProgress.TopIndex = lstProgress.Items.Count - 1;
        }

        /// <summary>One CSV file a table, its column names in the first line; an empty field stands for NULL. A file already there (the save dialog asked) is replaced.</summary>
        private void WriteZip(Dictionary<string, DataTable> tables)
        {
            using (ZipArchive zip = new ZipArchive(File.Create(m_sPath), ZipArchiveMode.Create))
            {
                foreach (KeyValuePair<string, DataTable> table in tables)
                {
                    using (StreamWriter writer = new StreamWriter(zip.CreateEntry(table.Key + CSV_EXTENSION).Open(), Encoding.UTF8))
                    {
                        writer.WriteLine(string.Join(",", table.Value.Columns.Cast<DataColumn>().Select(c => CsvField(c.ColumnName))));
                        foreach (DataRow row in table.Value.Rows)
                            writer.WriteLine(string.Join(",", row.ItemArray.Select(v => CsvField(v == DBNull.Value ? null : Convert.ToString(v, CultureInfo.InvariantCulture)))));
                    }
                }
            }
        }

        private static string CsvField(string value)
        {
            if (value == null)
                return string.Empty;
            return value.IndexOfAny(new[] { ',', '"', '\r', '\n' }) < 0 && value.Length > 0 ? value : "\"" + value.Replace("\"", "\"\"") + "\"";
        }

        private List<ProcessCSVFileOperationResult> ReadZip()
        {
            List<ProcessCSVFileOperationResult> inputs = new List<ProcessCSVFileOperationResult>();
            using (ZipArchive zip = ZipFile.OpenRead(m_sPath))
            {
                foreach (ZipArchiveEntry entry in zip.Entries.Where(x => x.Name.EndsWith(CSV_EXTENSION, StringComparison.OrdinalIgnoreCase)))
                {
                    DataTable data = new DataTable(Path.GetFileNameWithoutExtension(entry.Name));
                    using (StreamReader reader = new StreamReader(entry.Open(), Encoding.UTF8))
                    {
                        List<object[]> records = ReadCsv(reader);
                        foreach (object column in records.Count > 0 ? records[0] : new object[0])
                            data.Columns.Add(Convert.ToString(column));
                        foreach (object[] record in records.Skip(1))
                            data.Rows.Add(record);
                    }
                    Report("Read " + data.Rows.Count + " rows of " + data.TableName + ".");
                    inputs.Add(new ProcessCSVFileOperationResult { TableName = data.TableName, Data = data, Success = true });
                }
            }
            return inputs;
        }

        /// <summary>The records of a CSV file that WriteZip wrote: an empty field is NULL, a quoted one ("" too) the text it holds, spaces kept.</summary>
        private static List<object[]> ReadCsv(TextReader reader)
        {
            List<object[]> records = new List<object[]>();
            List<object> fields = new List<object>();
            StringBuilder field = new StringBuilder();
            bool quoted = false, inQuotes = false;
            for (int c = reader.Read(); c >= 0; c = reader.Read())
            {
                if (c == '"' && inQuotes && reader.Peek() == '"')
                    field.Append((char)reader.Read());
                else if (c == '"')
                {
                    inQuotes = !inQuotes;
                    quoted = true;
                }
                else if (inQuotes || (c != ',' && c != '\r' && c != '\n'))
                    field.Append((char)c);
                else if (c != '\r')
                {
                    fields.Add(quoted || field.Length > 0 ? (object)field.ToString() : DBNull.Value);
                    field.Clear();
                    quoted = false;
                    if (c == '\n')
                    {
                        records.Add(fields.ToArray());
                        fields.Clear();
                    }
                }
            }
            return records;
        }
    }
}
