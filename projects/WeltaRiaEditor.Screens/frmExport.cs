/*
 * Exports the contents of selected database tables to CSV files without blocking the window. The
 * table list is filled on load. Export asks for one file when a single table is chosen, or for a
 * folder when several are, and hands the table and path lists to backgroundWorker1. ExportTables
 * runs on the worker thread and reports progress objects that the ProgressChanged handler shows on
 * the UI thread, while RunWorkerCompleted shows the outcome and re-enables the button. Closing the
 * form requests cancellation, which the worker checks at several points, including before each
 * row.
 */
using System;
using System.Drawing;
using System.Collections.Generic;
using System.ComponentModel;
using System.Windows.Forms;
using PKToolsDataAccess;
using System.IO;
using System.Data.SqlClient;
using System.Text;

namespace WeltaRiaEditor
{
	/// <summary>
	/// Summary description for frmExport.
	/// </summary>
	public class frmExport : System.Windows.Forms.Form
	{
		/// <summary>
		/// Each table load and each export run opens its own connection with this string, and the
		/// export connection is opened on the worker thread.
		/// </summary>
		private string _pplusConnectionString;

		private System.Windows.Forms.ProgressBar progressBarRecords;
		private System.Windows.Forms.Label labelProgress;
		private System.Windows.Forms.Button butClose;
		private System.Windows.Forms.Button butExport;
		private System.Windows.Forms.ListBox listTables;
		private System.Windows.Forms.SaveFileDialog saveFileDialog1;
		private System.ComponentModel.BackgroundWorker backgroundWorker1;
		private System.Windows.Forms.Label labelStatus;
		private FolderBrowserDialog folderBrowserDialog1;
		/// <summary>
		/// Required designer variable.
		/// </summary>
		private System.ComponentModel.Container components = null;

		public frmExport(string pplusConnectionString)
		{
			//
			// Required for Windows Form Designer support
			//
			InitializeComponent();

			_pplusConnectionString = pplusConnectionString;
		}

		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			if( disposing )
			{
				if(components != null)
				{
					components.Dispose();
				}
			}
			base.Dispose( disposing );
		}

		#region Windows Form Designer generated code
		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(frmExport));
			this.listTables = new System.Windows.Forms.ListBox();
			this.progressBarRecords = new System.Windows.Forms.ProgressBar();
			this.labelProgress = new System.Windows.Forms.Label();
			this.butClose = new System.Windows.Forms.Button();
			this.butExport = new System.Windows.Forms.Button();
			this.saveFileDialog1 = new System.Windows.Forms.SaveFileDialog();
			this.backgroundWorker1 = new System.ComponentModel.BackgroundWorker();
			this.labelStatus = new System.Windows.Forms.Label();
			this.folderBrowserDialog1 = new System.Windows.Forms.FolderBrowserDialog();
			this.SuspendLayout();
			// 
			// listTables
			// 
			resources.ApplyResources(this.listTables, "listTables");
			this.listTables.Name = "listTables";
			this.listTables.SelectionMode = System.Windows.Forms.SelectionMode.MultiExtended;
			// 
			// progressBarRecords
			// 
			resources.ApplyResources(this.progressBarRecords, "progressBarRecords");
			this.progressBarRecords.Name = "progressBarRecords";
			// 
			// labelProgress
			// 
			resources.ApplyResources(this.labelProgress, "labelProgress");
			this.labelProgress.Name = "labelProgress";
			// 
			// butClose
			// 
			resources.ApplyResources(this.butClose, "butClose");
			this.butClose.DialogResult = System.Windows.Forms.DialogResult.Cancel;
			this.butClose.Name = "butClose";
			// 
			// butExport
			// 
			resources.ApplyResources(this.butExport, "butExport");
			this.butExport.Name = "butExport";
			this.butExport.Click += new System.EventHandler(this.butExport_Click);
			// 
			// saveFileDialog1
			// 
			this.saveFileDialog1.DefaultExt = "csv";
			resources.ApplyResources(this.saveFileDialog1, "saveFileDialog1");
			this.saveFileDialog1.RestoreDirectory = true;
			// 
			// backgroundWorker1
			// 
			this.backgroundWorker1.WorkerReportsProgress = true;
			this.backgroundWorker1.WorkerSupportsCancellation = true;
			this.backgroundWorker1.DoWork += new System.ComponentModel.DoWorkEventHandler(this.backgroundWorker1_DoWork);
			this.backgroundWorker1.ProgressChanged += new System.ComponentModel.ProgressChangedEventHandler(this.backgroundWorker1_ProgressChanged);
			this.backgroundWorker1.RunWorkerCompleted += new System.ComponentModel.RunWorkerCompletedEventHandler(this.backgroundWorker1_RunWorkerCompleted);
			// 
			// labelStatus
			// 
			resources.ApplyResources(this.labelStatus, "labelStatus");
			this.labelStatus.Name = "labelStatus";
			// 
			// folderBrowserDialog1
			// 
			resources.ApplyResources(this.folderBrowserDialog1, "folderBrowserDialog1");
			// 
			// frmExport
			// 
			resources.ApplyResources(this, "$this");
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
			this.Controls.Add(this.labelStatus);
			this.Controls.Add(this.butExport);
			this.Controls.Add(this.butClose);
			this.Controls.Add(this.labelProgress);
			this.Controls.Add(this.progressBarRecords);
			this.Controls.Add(this.listTables);
			this.Name = "frmExport";
			this.FormClosing += new System.Windows.Forms.FormClosingEventHandler(this.frmExport_FormClosing);
			this.Load += new System.EventHandler(this.frmExport_Load);
			this.ResumeLayout(false);
			this.PerformLayout();

		}
		#endregion

		private void LoadTables()
		{
			this.listTables.BeginUpdate();
			this.listTables.Items.Clear();
			using (SqlConnection oConn = new SqlConnection(this._pplusConnectionString))
			{
				oConn.Open();
				// The list items are the table objects themselves. Their ToString supplies the
				// displayed text, the default file name and the status label text.
				foreach (SQLServerSchemaTable table in WeltaRiaEditor.Data.PKToolsDataAccess.GetTablesForCurrentDatabase(oConn, new string[0], false))
					this.listTables.Items.Add(table);
			}
			this.listTables.EndUpdate();
		}

		private void frmExport_Load(object sender, System.EventArgs e)
		{
			this.LoadTables();
		}

		private void butExport_Click(object sender, System.EventArgs e)
		{
			this.Export();
		}

		/// <summary>
		/// TableNames and FilePaths are parallel lists: entry i of one belongs with entry i of the
		/// other.
		/// </summary>
		class ExportWorkArgs
		{
			public List<SQLServerSchemaTable> TableNames;
			public List<string> FilePaths;
		}

		private void Export()
		{
			ExportWorkArgs workArgs = null;
			if (this.listTables.SelectedItems.Count == 0)
				MessageBox.Show(this, "Select one or more tables in the list.", this.Text);
			else if (this.listTables.SelectedItems.Count == 1)
			{
				SQLServerSchemaTable table = (SQLServerSchemaTable)this.listTables.SelectedItem;
				this.saveFileDialog1.FileName = this.GetDefaultFileName(table.ToString());
				if (this.saveFileDialog1.ShowDialog(this) == DialogResult.OK)
					workArgs = new ExportWorkArgs() { FilePaths = new List<string>() { this.saveFileDialog1.FileName }, TableNames = new List<SQLServerSchemaTable>() { table } };
			}
			else if (this.folderBrowserDialog1.ShowDialog(this) == DialogResult.OK)
			{
				workArgs = new ExportWorkArgs() { FilePaths = new List<string>(), TableNames = new List<SQLServerSchemaTable>() };
				foreach (SQLServerSchemaTable table in this.listTables.SelectedItems)
				{
					workArgs.TableNames.Add(table);
					// A table whose text is T becomes T.csv in the chosen folder. The StreamWriter
					// later opens it with append off, so an existing file of that name is
					// overwritten.
					workArgs.FilePaths.Add(System.IO.Path.Combine(this.folderBrowserDialog1.SelectedPath, this.GetDefaultFileName(table.ToString())));
				}
			}

			// Cancelling either dialog leaves workArgs null, so nothing starts.
			if (workArgs != null)
			{
				// The button stays disabled until RunWorkerCompleted, since RunWorkerAsync throws
				// while the worker is still busy.
				this.butExport.Enabled = false;
				this.labelStatus.Text = "Export starting...";
				this.progressBarRecords.Value = this.progressBarRecords.Minimum;
				this.backgroundWorker1.RunWorkerAsync(workArgs);
			}
		}

		private string GetDefaultFileName(string tableName)
		{
			return tableName + ".csv";
		}

		/// <summary>
		/// Carries the whole table list plus an index so the UI handler can name the current table.
		/// RecordCount serves as the progress bar maximum.
		/// </summary>
		class ExportProgressArgs
		{
			public List<SQLServerSchemaTable> TableNames;
			public int TableIndex;
			public int RecordCount;
			public int RecordsCompleted;
		}

		private void ExportTables(BackgroundWorker worker, ExportWorkArgs workArgs)
		{
			if (worker.CancellationPending)
				return;
			using (SqlConnection oConn = new SqlConnection(this._pplusConnectionString))
			{
				oConn.Open();
				for (int i = 0; i < workArgs.TableNames.Count; i++)
				{
					if (worker.CancellationPending)
						return;
					SQLServerSchemaTable table = workArgs.TableNames[i];
					string filePath = workArgs.FilePaths[i];
					// Each name part is bracketed with any ] doubled, so schema dbo and table a]b
					// become [dbo].[a]]b], and a null part becomes [].
					string quotedName = "[" + (table.SchemaName ?? string.Empty).Replace("]", "]]") + "].[" + (table.TableName ?? string.Empty).Replace("]", "]]") + "]";

					// Count rows and report progress.
					int rowCount = 1;
					int rowsWritten = 0;
					// This first report, sent before the count query, uses a maximum of 1 and zero
					// rows done, so the bar starts empty while counting runs.
					worker.ReportProgress(0, new ExportProgressArgs() { TableNames = workArgs.TableNames, TableIndex = i, RecordCount = rowCount, RecordsCompleted = rowsWritten });
					using (SqlCommand cmdCount = new SqlCommand("select count(1) from " + quotedName, oConn))
						rowCount = Convert.ToInt32(cmdCount.ExecuteScalar());
					// The second report gives the real row count. It is taken before the select,
					// so rows added or removed in between are not reflected.
					worker.ReportProgress(0, new ExportProgressArgs() { TableNames = workArgs.TableNames, TableIndex = i, RecordCount = rowCount, RecordsCompleted = rowsWritten });
					if (worker.CancellationPending)
						return;

					// Write rows to the file.
					using (StreamWriter writer = new StreamWriter(filePath, false, Encoding.UTF8))
					{
						// An early return on cancellation still disposes the writer, which leaves
						// a partly written file at filePath.
						using (SqlCommand cmdSelect = new SqlCommand("select * from " + quotedName, oConn))
						using (SqlDataReader reader = cmdSelect.ExecuteReader())
						{
							if (worker.CancellationPending)
								return;

							// Write column headers.
							for (int c = 0; c < reader.FieldCount; c++)
							{
								if (c != 0)
									writer.Write(',');
								writer.Write(reader.GetName(c));
							}
							writer.WriteLine();

							// Write rows.
							while (reader.Read())
							{
								if (worker.CancellationPending)
									return;

								// Write 1 row.
								for (int c = 0; c < reader.FieldCount; c++)
								{
									if (c != 0)
										writer.Write(',');

									// Get the text value of the column data.
									string value;
									if (reader.IsDBNull(c))
										value = string.Empty;
									else
									{
										// Formatting depends on the column's .NET type name. GUIDs
										// are written in braces and upper case, binary as Base64,
										// and double and float with G17 and G9 so the text
										// round-trips to the same value. Everything else uses
										// ToString under the current culture, and a database null
										// becomes an empty field.
										switch (reader.GetFieldType(c).ToString())
										{
											case "System.Guid":
												// For guids, we need "{GUID}" with upper-case letters.
												value = "{" + reader[c].ToString().ToUpper() + "}";
												break;
											case "System.Byte[]":
												value = Convert.ToBase64String((byte[])reader[c]);
												break;
											case "System.Double":
												value = reader.GetDouble(c).ToString("G17");
												break;
											case "System.Single":
												value = reader.GetFloat(c).ToString("G9");
												break;
											default:
												value = reader[c].ToString();
												break;
										}
									}

									// Escape value if necessary, and write it.
									if (value.IndexOf(',') >= 0 || value.IndexOf('\"') >= 0 || value.IndexOf('\n') >= 0 || value.IndexOf('\r') >= 0
										|| value.StartsWith(" ") || value.EndsWith(" ")
										|| value.StartsWith("\t") || value.EndsWith("\t"))
									{
										// Quoted values have their inner quotes doubled, so a"b,c
										// is written as "a""b,c".
										writer.Write('"');
										writer.Write(value.Replace("\"", "\"\""));
										writer.Write('"');
									}
									else
										writer.Write(value);
								}
								writer.WriteLine();
								rowsWritten++;
								// One progress report is sent per row, and each is queued to the
								// UI thread.
								worker.ReportProgress(0, new ExportProgressArgs() { TableNames = workArgs.TableNames, TableIndex = i, RecordCount = rowCount, RecordsCompleted = rowsWritten });
							}
						}
					}
				}
			}
		}

		private void backgroundWorker1_DoWork(object sender, DoWorkEventArgs e)
		{
			BackgroundWorker worker = (BackgroundWorker)sender;
			this.ExportTables(worker, (ExportWorkArgs)e.Argument);
			// Marks the result as cancelled when ExportTables returned early for a pending cancel.
			// An exception thrown in ExportTables surfaces as e.Error instead.
			e.Cancel = worker.CancellationPending;
		}

		private void backgroundWorker1_ProgressChanged(object sender, ProgressChangedEventArgs e)
		{
			ExportProgressArgs progress = (ExportProgressArgs)e.UserState;
			this.labelStatus.Text = string.Format("Exporting table {0}...", progress.TableNames[progress.TableIndex]);
			// Maximum is set before Value, so Value is checked against the current table's count
			// rather than the previous table's.
			this.progressBarRecords.Maximum = progress.RecordCount;
			this.progressBarRecords.Value = progress.RecordsCompleted;
		}

		private void backgroundWorker1_RunWorkerCompleted(object sender, RunWorkerCompletedEventArgs e)
		{
			// Error is checked first; otherwise Cancelled decides between resetting the bar and
			// filling it.
			if (e.Error != null)
			{
				this.progressBarRecords.Value = this.progressBarRecords.Minimum;
				this.labelStatus.Text = "Export failed";
				MessageBox.Show(this, string.Format("Export failed. {0}", e.Error.Message), this.Text);
			}
			else if (e.Cancelled)
			{
				this.progressBarRecords.Value = this.progressBarRecords.Minimum;
				this.labelStatus.Text = "Export cancelled";
			}
			else
			{
				this.progressBarRecords.Value = this.progressBarRecords.Maximum;
				this.labelStatus.Text = "Export complete";
			}
			this.butExport.Enabled = true;
		}

		private void frmExport_FormClosing(object sender, FormClosingEventArgs e)
		{
			// Only requests cancellation. The form goes on closing without waiting, and the worker
			// stops at its next check.
			if (this.backgroundWorker1.IsBusy)
				this.backgroundWorker1.CancelAsync();
		}
	}
}
