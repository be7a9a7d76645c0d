/*
 * Three independent helpers built on DBFactory. DBPatch opens one connection and runs the SQL
 * entries of each patch zip in turn; LocalBraberenDBCopy reads each base table of one database and
 * inserts every row into the same-named table of another. RunningInBackgroundDialog is an
 * OK/Cancel form for a caller to show modally.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.Common;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using Ionic.Zip;

namespace ZALDETIA.AutoloaderLib
{
    /// <summary>
    /// Applies the patches of a PK database in file name order: each patch zip holds SQL files,
    /// run against the database in entry order.
    /// </summary>
    public class DBPatch
    {
        private readonly string m_sDatabase;
        private readonly string[] m_arPatchFiles;
        private readonly DataProviderType m_eType;

        public DBPatch(string database, string[] patchFiles, bool isSQLCE)
        {
            m_sDatabase = database;
            m_arPatchFiles = patchFiles;
            // isSQLCE forces the SQL CE provider; otherwise the type is worked out from the
            // database path.
            m_eType = isSQLCE ? DataProviderType.SQLCE : DBFactory.GetDataProviderType(database);
        }

        /// <summary>
        /// Returns false only when no connection is created; a failing zip or statement throws, and
        /// earlier statements stay applied, since none run in a transaction.
        /// </summary>
        public bool ApplyPatches()
        {
            using (DbConnection connection = DBFactory.GetConnection(m_eType, DBFactory.GetConnectionString(m_eType, m_sDatabase, DBFactory.GetPassword(m_eType, m_sDatabase))))
            {
                if (connection == null)
                    return false;
                connection.Open();
                // Full paths sort ordinal and case-insensitive, so "p10.zip" runs before "p2.zip";
                // the whole text of each .sql entry runs as one command.
                foreach (string patchFile in m_arPatchFiles.OrderBy(f => f, StringComparer.OrdinalIgnoreCase))
                    using (ZipFile zip = ZipFile.Read(patchFile))
                        foreach (ZipEntry entry in zip.Entries.Where(e => e.FileName.EndsWith(".sql", StringComparison.OrdinalIgnoreCase)))
                            using (StreamReader reader = new StreamReader(entry.OpenReader()))
                                DBFactory.GetCommand(m_eType, reader.ReadToEnd(), connection).ExecuteNonQuery();
            }
            return true;
        }
    }

    /// <summary>Copies the rows of every table of the Access Braberen database into the new one.</summary>
    public class LocalBraberenDBCopy
    {
        private readonly string m_sSource, m_sDestination, m_sPassword;
        private readonly LogUtility m_oLog;
        private readonly AutoloaderStatusThreadHelper m_oThreadHelper;

        public LocalBraberenDBCopy(string source, string destination, LogUtility log, AutoloaderStatusThreadHelper threadHelper, string password)
        {
            m_sSource = source;
            m_sDestination = destination;
            m_oLog = log;
            m_oThreadHelper = threadHelper;
            m_sPassword = password;
        }

        public void CopyData()
        {
            // The destination's provider comes from its path, the source's from OpenConnection.
            DataProviderType sourceType, destinationType = DBFactory.GetDataProviderType(m_sDestination);
            using (DbConnection source = DBFactory.OpenConnection(m_sSource, out sourceType))
            using (DbConnection destination = DBFactory.GetConnection(destinationType, DBFactory.GetConnectionString(destinationType, m_sDestination, m_sPassword)))
            {
                destination.Open();
                // Keeps only schema rows of type "TABLE", so views and other entry types are
                // skipped.
                foreach (DataRow table in source.GetSchema("Tables").Rows.Cast<DataRow>().Where(r => r["TABLE_TYPE"].ToString() == "TABLE"))
                {
                    string name = table["TABLE_NAME"].ToString();
                    DataTable rows = new DataTable(name);
                    DBFactory.GetDataAdapter(sourceType, "SELECT * FROM [" + name + "]", source).Fill(rows);
                    DbDataAdapter adapter = DBFactory.GetDataAdapter(destinationType, "SELECT * FROM [" + name + "]", destination);
                    // The builder binds to the adapter so Update can generate INSERT commands; its
                    // return value is not needed.
                    DBFactory.GetCommandBuilder(destinationType, adapter);
                    // Fill leaves rows Unchanged, which Update ignores; marking them Added makes
                    // Update insert every row.
                    foreach (DataRow row in rows.Rows)
                        row.SetAdded();
                    adapter.Update(rows);
                    m_oLog.PostMessage("Copied " + rows.Rows.Count + " rows of " + name, "LocalBraberenDBCopy.CopyData");
                }
            }
        }
    }

    /// <summary>Asks whether to go on while another download's Heartbeat file is fresh.</summary>
    public class RunningInBackgroundDialog : Form
    {
        /// <summary>
        /// OK and Cancel set DialogResult, and Enter and Esc trigger them, so ShowDialog returns
        /// the user's choice.
        /// </summary>
        public RunningInBackgroundDialog(string rootDirectory, FileInfo heartbeat)
        {
            Text = "Autoloader";
            ClientSize = new Size(420, 120);
            Label message = new Label { Dock = DockStyle.Top, Height = 70, Padding = new Padding(10),
                Text = "An update of " + rootDirectory + " is running in the background (last seen " + heartbeat.LastWriteTime + "). Run the Autoloader anyway?" };
            Button ok = new Button { Text = "OK", DialogResult = DialogResult.OK, Location = new Point(230, 85) };
            Button cancel = new Button { Text = "Cancel", DialogResult = DialogResult.Cancel, Location = new Point(320, 85) };
            Controls.AddRange(new Control[] { message, ok, cancel });
            AcceptButton = ok;
            CancelButton = cancel;
        }
    }
}
