/*
 * The form lists local users and lets the operator export one user to a password-protected zip, or
 * import a user from such a zip. On export, a blank template database is copied to a scratch file.
 * Every table found in both the local database and the template is then filled, with the user
 * tables filtered by the selected user's ID, and the result is zipped. On import, the zip is
 * checked for the expected database and unzipped. Each shared table is then merged into the local
 * database, matching existing rows by the key columns listed in an encrypted XML config loaded at
 * form Load. The constructor picks the working folder once, based on whether shared-folder
 * terminal-session mode is active.
 */
using System;
using System.IO;
using System.Data;
using System.Drawing;
using System.Collections;
using System.ComponentModel;
using System.Windows.Forms;
using ZALDETIA.ApplicationObject;
using TormeVex;
using TormeVex.Security;
using ZALDETIA.LocalDataAccess;
using TormeVex.TerminalServer;
using ZALDETIA.FileCompressor;
using System.Xml;

namespace WeltaRia
{
	public class formUserImportExport : System.Windows.Forms.Form
	{
        /* CLASS private members */
        /* ===================== */
        private const string HELP_FILE_NAME = "BrabeRen.chm";
        private const string HELP_FILE_TOPIC = @"BrabeRen/The_Tools_Menu/User_Import_Export_Form.htm";

        /// <summary>
        /// The zip password is used both to create the export zip and to check and unzip an import
        /// zip, so both sides must use the same value.
        /// </summary>
        private const string cPassword = "<zip-password>";
        /// <summary>
        /// The template database is copied fresh for every export. It must exist in sBlankDBPath,
        /// or LoadUsers shows an error instead of the user list.
        /// </summary>
        private const string cBlankDBName = "ExportUser.mdb";
        /// <summary>
        /// This is the entry name the zip must contain. ValidFile checks for it, and ImportUser
        /// opens the unzipped file by this name.
        /// </summary>
        private const string cZipDBName = "User.mdb";
        private const string cTempDBName = "Temp.mdb";

        private HelpProvider hpHelpProvider;

        /// <summary>
        /// Holds the folder of the template database. In terminal-session mode it is also the
        /// working folder for scratch, zip and unzipped files.
        /// </summary>
        private string sBlankDBPath;
        /// <summary>
        /// Holds the assembly's folder. Outside terminal-session mode it is the working folder.
        /// </summary>
        private string sAppPath;
        private bool IsTerminalServerUser = false;
        /// <summary>
        /// Filled by LoadConfigFile during Load and read by CopyTableForImport to find the key
        /// columns of each imported table.
        /// </summary>
        private ImportTableList itl;

        private ZALDETIA.ApplicationObject.clsApplicationObject AppObject;
        private System.Windows.Forms.Panel panel1;
        private System.Windows.Forms.Button butClose;
        private System.Windows.Forms.Panel panel2;
        private System.Windows.Forms.Panel panel3;
        private System.Windows.Forms.Panel panel4;
        private System.Windows.Forms.Button butImport;
        private System.Windows.Forms.Button butExport;
        private System.Windows.Forms.ListView listView1;
        private System.Windows.Forms.OpenFileDialog openFileDialog1;
        private System.Windows.Forms.SaveFileDialog saveFileDialog1;
        private System.Windows.Forms.ColumnHeader columnHeader1;
        private System.Windows.Forms.ColumnHeader columnHeader2;

		/// <summary>
		/// Required designer variable.
		/// </summary>
		private System.ComponentModel.Container components = null;

		public formUserImportExport(Icon icon, ZALDETIA.ApplicationObject.clsApplicationObject appObject)
		{
			//
			// Required for Windows Form Designer support
			//
			InitializeComponent();

            hpHelpProvider = new HelpProvider();
            HelpButton = true;

            hpHelpProvider.HelpNamespace = HELP_FILE_NAME;
            hpHelpProvider.SetHelpKeyword(this, HELP_FILE_TOPIC);
            hpHelpProvider.SetHelpNavigator(this, HelpNavigator.Topic);
            hpHelpProvider.SetShowHelp(this, true);

			this.Icon = icon;
			AppObject = appObject;

            // Both the config flag and a live terminal session are required. Otherwise the
            // template and all work files live next to the assembly.
            if (AppObject.AppConfig.UseSharedAppFolderForTerminalServices && 
                TerminalServer.IsTerminalSession() )
            {
                IsTerminalServerUser = true;
                sAppPath = GetType().Assembly.Location;
                sAppPath =  Path.GetDirectoryName(sAppPath);
                // In terminal-session mode the template comes from the configured directory, while
                // sAppPath still points at the assembly folder.
                sBlankDBPath = AppObject.AppConfig.TerminalServerDatabaseDirectory ;
            }
            else
            {
                sBlankDBPath = GetType().Assembly.Location;
                sBlankDBPath = Path.GetDirectoryName(sBlankDBPath);
                sAppPath = sBlankDBPath;
            }
		}

		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			if( disposing )
			{
				if (components != null) 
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
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(formUserImportExport));
            this.panel1 = new System.Windows.Forms.Panel();
            this.butClose = new System.Windows.Forms.Button();
            this.panel2 = new System.Windows.Forms.Panel();
            this.panel4 = new System.Windows.Forms.Panel();
            this.listView1 = new System.Windows.Forms.ListView();
            this.columnHeader1 = new System.Windows.Forms.ColumnHeader();
            this.columnHeader2 = new System.Windows.Forms.ColumnHeader();
            this.panel3 = new System.Windows.Forms.Panel();
            this.butImport = new System.Windows.Forms.Button();
            this.butExport = new System.Windows.Forms.Button();
            this.openFileDialog1 = new System.Windows.Forms.OpenFileDialog();
            this.saveFileDialog1 = new System.Windows.Forms.SaveFileDialog();
            this.panel1.SuspendLayout();
            this.panel2.SuspendLayout();
            this.panel4.SuspendLayout();
            this.panel3.SuspendLayout();
            this.SuspendLayout();
            // 
            // panel1
            // 
            this.panel1.Controls.Add(this.butClose);
            resources.ApplyResources(this.panel1, "panel1");
            this.panel1.Name = "panel1";
            // 
            // butClose
            // 
            this.butClose.DialogResult = System.Windows.Forms.DialogResult.OK;
            resources.ApplyResources(this.butClose, "butClose");
            this.butClose.Name = "butClose";
            // 
            // panel2
            // 
            this.panel2.Controls.Add(this.panel4);
            this.panel2.Controls.Add(this.panel3);
            resources.ApplyResources(this.panel2, "panel2");
            this.panel2.Name = "panel2";
            // 
            // panel4
            // 
            this.panel4.Controls.Add(this.listView1);
            resources.ApplyResources(this.panel4, "panel4");
            this.panel4.Name = "panel4";
            // 
            // listView1
            // 
            this.listView1.Columns.AddRange(new System.Windows.Forms.ColumnHeader[] {
            this.columnHeader1,
            this.columnHeader2});
            resources.ApplyResources(this.listView1, "listView1");
            this.listView1.FullRowSelect = true;
            this.listView1.MultiSelect = false;
            this.listView1.Name = "listView1";
            this.listView1.UseCompatibleStateImageBehavior = false;
            this.listView1.View = System.Windows.Forms.View.Details;
            // 
            // columnHeader1
            // 
            resources.ApplyResources(this.columnHeader1, "columnHeader1");
            // 
            // columnHeader2
            // 
            resources.ApplyResources(this.columnHeader2, "columnHeader2");
            // 
            // panel3
            // 
            this.panel3.Controls.Add(this.butImport);
            this.panel3.Controls.Add(this.butExport);
            resources.ApplyResources(this.panel3, "panel3");
            this.panel3.Name = "panel3";
            // 
            // butImport
            // 
            resources.ApplyResources(this.butImport, "butImport");
            this.butImport.Name = "butImport";
            this.butImport.Click += new System.EventHandler(this.butImport_Click);
            // 
            // butExport
            // 
            resources.ApplyResources(this.butExport, "butExport");
            this.butExport.Name = "butExport";
            this.butExport.Click += new System.EventHandler(this.butExport_Click);
            // 
            // saveFileDialog1
            // 
            this.saveFileDialog1.FileName = "doc1";
            // 
            // formUserImportExport
            // 
            resources.ApplyResources(this, "$this");
            this.Controls.Add(this.panel2);
            this.Controls.Add(this.panel1);
            this.Name = "formUserImportExport";
            this.Load += new System.EventHandler(this.formUserImportExport_Load);
            this.panel1.ResumeLayout(false);
            this.panel2.ResumeLayout(false);
            this.panel4.ResumeLayout(false);
            this.panel3.ResumeLayout(false);
            this.ResumeLayout(false);

		}
		#endregion

		/// <summary>
		/// Holds one config entry: a table name plus the key columns used to match an imported row
		/// with an existing local row.
		/// </summary>
		private class ImportTable
		{
			public String Name;
			public ImportKeyList Keys;

            const Int32 SerializationVersion = 1;

            public ImportTable()
			{
				Keys = new ImportKeyList();
			}

			/// <summary>
			/// Parses a standalone XML string and hands its root element to the node overload.
			/// </summary>
			public void LoadSerialization(String serialization)
			{
				XmlDocument doc;

				doc = new XmlDocument();
				doc.LoadXml(serialization);

				LoadSerialization(doc.DocumentElement);
			}

			/// <summary>
			/// Expects child elements "name" and "keys". If either is absent, SelectSingleNode
			/// returns null and the member access throws. Each child of "keys" becomes one
			/// ImportKey.
			/// </summary>
			public void LoadSerialization(XmlNode node)
			{
				Name = node.SelectSingleNode("name").InnerText;
				XmlNode tmp = node.SelectSingleNode("keys");
				foreach (XmlNode curNode2 in tmp.ChildNodes)
				{
					ImportKey newKey;

					newKey = new ImportKey();
					newKey.LoadSerialization(curNode2);
					Keys.Add(newKey);
				}
			}

            /// <summary>
            /// Returns an attribute's value by position rather than by name. For an index past the
            /// last attribute, Item returns null and the Value access throws.
            /// </summary>
            private String GetAttrValue(XmlNode node, Int32 Count)
            {
                XmlNamedNodeMap attrs = node.Attributes;
                return attrs.Item(Count).Value;
            }
		}

		/// <summary>
		/// The indexer casts on read, so an item of any other type added through the base ArrayList
		/// throws InvalidCastException when read back.
		/// </summary>
		private class ImportTableList : ArrayList
        {
            const Int32 SerializationVersion = 1;

            public new ImportTable this[Int32 indexin]
			{
				get
				{
					return (ImportTable)base[indexin];
				}
				set
				{
					base[indexin] = value;
				}
			}
			/// <summary>
			/// A null or empty string leaves the list empty, so import then skips every table.
			/// Otherwise each child of the root element becomes one table entry; for example, a
			/// root with three children yields three entries.
			/// </summary>
			public void LoadSerialization(String sXML)
			{
				XmlDocument doc;
				ImportTable newObj;

				if (sXML != null && sXML.Length > 0)
				{
					doc = new XmlDocument();
					doc.LoadXml(sXML);
					XmlNode mainEl = doc.DocumentElement;
					foreach (XmlNode curNode in mainEl.ChildNodes)
					{
						newObj = new ImportTable();
						newObj.LoadSerialization(curNode);
						Add(newObj);
					}
				}
			}
		}

		/// <summary>
		/// Key names a column; Type selects how values are compared, and CopyTableForImport accepts
		/// only "GUID".
		/// </summary>
		private class ImportKey
		{
			public String Key;
			public String Type;

            const Int32 SerializationVersion = 1;
            public void LoadSerialization(XmlNode node)
            {
                Key = node.InnerText;
                // Takes the first attribute whatever its name. A key node with no attributes
                // throws here.
                Type = node.Attributes[0].Value;
            }
		}

		private class ImportKeyList : ArrayList
		{
            const Int32 SerializationVersion = 1;
            public new ImportKey this[Int32 indexin]
			{
				get
				{
					return (ImportKey)base[indexin];
				}
				set
				{
					base[indexin] = value;
				}
			}
		}

		private void butExport_Click(object sender, System.EventArgs e)
		{
			// MultiSelect is off, so this simply requires a selected row.
			if (listView1.SelectedItems.Count == 1)
			{
				saveFileDialog1.DefaultExt = "zip";
				saveFileDialog1.AddExtension = true;
				saveFileDialog1.OverwritePrompt = true;
				saveFileDialog1.RestoreDirectory = true;
				// For a user named "admin", the suggested file name is "User-admin.zip".
				saveFileDialog1.FileName = "User-" + listView1.SelectedItems[0].Text + ".zip";
				if (saveFileDialog1.ShowDialog(this) == DialogResult.OK)
				{
					// The item's Tag holds the user's Guid, stored by LoadUsers.
					if (!ExportUser((Guid)listView1.SelectedItems[0].Tag, saveFileDialog1.FileName, cTempDBName, cZipDBName))
					{
						MessageBox.Show(this, UserImportExportResources.Strings.ERRORCouldNotExportUser);
					}
				}
			}
		}

		private void formUserImportExport_Load(object sender, System.EventArgs e)
		{
			// The config is loaded first so that itl is ready before any import can run.
			LoadConfigFile();
			LoadUsers();
		}

		private void LoadConfigFile()
		{
			String fileName;
			String contents;
			Encryption enc;

			enc = new Encryption();
			String tmp = GetType().Assembly.Location;
			tmp = Path.GetDirectoryName(tmp);
			// The config file is always read from the assembly's folder, in both modes.
			fileName = tmp + @"\UserImportTables.xml.enc";

			contents = enc.Decrypt(fileName);

			// Each call replaces the previous table list rather than appending to it.
			itl = new ImportTableList();
			itl.LoadSerialization(contents);
		}

		private void LoadUsers()
		{
			// The list is filled only when the export template exists, so export is effectively
			// unavailable without it.
			if (File.Exists(Path.Combine(sBlankDBPath, "ExportUser.mdb")))
			{
				listView1.BeginUpdate();
				// Clearing first makes the reload after an import show the current users without
				// duplicates.
				listView1.Items.Clear();
				DataSet ds;

				ds = AppObject.LocalDataAccess.GetAllUsers();
				foreach (DataRow curRow in ds.Tables[0].Rows)
				{
					ListViewItem lvItem;

					lvItem = new ListViewItem();
					lvItem.Text = (String)curRow["UserName"];
					// A missing login date still adds an empty subitem, so every row has the same
					// number of columns.
					if (curRow["LastServerLogin"] != DBNull.Value)
					{
						lvItem.SubItems.Add(((DateTime)curRow["LastServerLogin"]).ToShortDateString());
					}
					else
					{
						lvItem.SubItems.Add("");
					}
					lvItem.Tag = (Guid)curRow["UserID"];
					listView1.Items.Add(lvItem);
				}
				listView1.EndUpdate();
			}
			else
			{
				MessageBox.Show(this, UserImportExportResources.Strings.ERRORCannotFind + sBlankDBPath +@"\ExportUser.mdb");
			}
		}

		private Boolean ExportUser(Guid UserID, String FileName, String DBTempName, String ZipFileName)
		{
			DataTable accessSchema;
			DataTable sqlSchema;
			System.Data.OleDb.OleDbConnection ppconn;
			System.Data.OleDb.OleDbConnection pplusConn;
			String DownloadType;

			String savePath = "";
			if (IsTerminalServerUser)
			{
			    // The scratch copy goes in the working folder for the current mode.
			    savePath = sBlankDBPath + @"\" + DBTempName;
			}
			else
			{
			    savePath = sAppPath + @"\" + DBTempName;
			}
			// file to export
		    File.Copy(sBlankDBPath + @"\" + cBlankDBName, savePath, true);

			// Clears attributes such as read-only inherited from the template, so the copy can be
			// opened for writing.
			File.SetAttributes(savePath, FileAttributes.Normal);


			ppconn = new System.Data.OleDb.OleDbConnection(AppObject.LocalDataAccess.ConnectionString);
			pplusConn = null;
			try
			{
				ppconn.Open();
				pplusConn = new System.Data.OleDb.OleDbConnection("Provider=Microsoft.Jet.OLEDB.4.0;Jet OLEDB:Database Password=<db-password>;Data Source=" + 
					savePath + ";");
				pplusConn.Open();
				// The first schema lists the local database's tables (the copy source); the second
				// lists the template copy's tables (the target).
				accessSchema = GetAccessSchema(ppconn.ConnectionString);
				sqlSchema = GetAccessSchema(pplusConn.ConnectionString);
				// If either side reports no tables, nothing is copied, but the still-blank copy is
				// zipped anyway.
				if (accessSchema.Rows.Count > 0 && sqlSchema.Rows.Count > 0)
				{
					CopyData(ppconn, pplusConn, accessSchema, sqlSchema, UserID);
				}
			}
			finally
			{
				ppconn.Close();
				ppconn.Dispose();
				ppconn = null;
				if (pplusConn != null)
				{
					pplusConn.Close();
					pplusConn.Dispose();
					pplusConn = null;
				}
			}


			if (IsTerminalServerUser)
			{
			    // The scratch file is renamed to the entry name import expects, then packed into
			    // the chosen zip path with the shared password.
			    File.Copy(savePath, sBlankDBPath + @"\" + ZipFileName, true);
                ZALDETIAFileCompressorLib fileCompressor = new ZALDETIAFileCompressorLib(sBlankDBPath, null);
			    fileCompressor.AddFile(sBlankDBPath + @"\" + ZipFileName, FileName, cPassword);
				//delete temp files
				try
				{
					// Cleanup errors are ignored, so a locked scratch file does not change the
					// outcome.
					File.Delete(savePath);
					File.Delete(sBlankDBPath + @"\" + ZipFileName);
				}
				catch (Exception)
				{
					// failure is not a concern
				}
			}
			else
			{
			    File.Copy(savePath, sAppPath + @"\" + ZipFileName, true);
                ZALDETIAFileCompressorLib fileCompressor = new ZALDETIAFileCompressorLib(sAppPath, null);
			    fileCompressor.AddFile(sAppPath + @"\" + ZipFileName, FileName, cPassword);
				//delete temp files
				try
				{
					File.Delete(savePath);
					File.Delete(sAppPath + @"\" + ZipFileName);
				}
				catch (Exception)
				{
					// failure is not a concern
				}
			}
			// Returns true whenever no exception occurred; exceptions from file copies, the
			// database or zipping propagate to the click handler.
			return true;
		}

		/// <summary>
		/// Column index 2 of an OLE DB Tables schema row is TABLE_NAME. A table is copied only when
		/// a target table has exactly the same name, compared case-sensitively, so tables present
		/// on one side only are skipped.
		/// </summary>
		private void CopyDataForImport (
			System.Data.OleDb.OleDbConnection SourceConn, 
			System.Data.OleDb.OleDbConnection TargetConn, 
			DataTable SourceTable, 
			DataTable TargetTable
			)
		{
			String SrcName;
			
			foreach (DataRow myRow in SourceTable.Rows)
			{
				SrcName = myRow.ItemArray[2].ToString();
				foreach (DataRow myRow2 in TargetTable.Rows)
				{
					if (myRow2.ItemArray[2].ToString() == SrcName)
					{
						CopyTableForImport(SrcName, SourceConn, TargetConn);
					}
				}
			}
		}

		/// <summary>
		/// Uses the same name matching as the import path, but passes the user ID so that the user
		/// tables are filtered while other shared tables are copied whole.
		/// </summary>
		private void CopyData(
			System.Data.OleDb.OleDbConnection SourceConn, 
			System.Data.OleDb.OleDbConnection TargetConn, 
			DataTable SourceTable, 
			DataTable TargetTable, 
			Guid UserID
			)
		{
			String SrcName;
			
			foreach (DataRow myRow in SourceTable.Rows)
			{
				SrcName = myRow.ItemArray[2].ToString();
				foreach (DataRow myRow2 in TargetTable.Rows)
				{
					if (myRow2.ItemArray[2].ToString() == SrcName)
					{
						CopyTable(SrcName, SourceConn, TargetConn, UserID);
					}
				}
			}
		}

		/// <summary>
		/// Merges one table into the local database. Tables without a config entry are skipped
		/// entirely, and the config lookup ignores case.
		/// </summary>
		private void CopyTableForImport(
			String TableName, 
			System.Data.OleDb.OleDbConnection SourceConnection, 
			System.Data.OleDb.OleDbConnection TargetConnection
			)
		{
			DataSet SourceDS;
			DataSet TargetDS;
			DataRow myRow = null;
			System.Data.OleDb.OleDbDataAdapter mySqlDataAdapter = null;
			ImportTable curTableInfo = null;

			foreach (ImportTable curTable in itl)
			{
				if (curTable.Name.ToUpper() == TableName.ToUpper())
				{
					curTableInfo = curTable;
					break;
				}
			}
			if (curTableInfo != null)
			{
				System.Data.OleDb.OleDbTransaction transaction;

				// The transaction is opened on the target before loading, because the target's
				// select command must join it. The adapter's Update then runs inside it, and it is
				// committed only if every row succeeds.
				transaction = TargetConnection.BeginTransaction();
				// Guid.Empty makes LoadAccessTable read the whole source table.
				SourceDS = LoadAccessTable(TableName, SourceConnection, Guid.Empty);
				TargetDS = LoadAccessTable(TableName, TargetConnection, ref mySqlDataAdapter, transaction);

				foreach (DataRow curSourceRow in SourceDS.Tables[0].Rows)
				{
					Boolean UpgradeTest;

					UpgradeTest = false;
					// Each target row is first assumed to match and is rejected by any key whose
					// values differ. For example, with keys UserID and ClientID, a target row with
					// the same UserID but another ClientID is rejected and the scan continues.
					// With no keys configured, the first target row matches.
					foreach (DataRow curTargetRow in TargetDS.Tables[0].Rows)
					{
						UpgradeTest = true;
						foreach (ImportKey curKey in curTableInfo.Keys)
						{
							switch (curKey.Type.ToUpper())
							{
								case "GUID":
									if ((Guid)curSourceRow[curKey.Key] != (Guid)curTargetRow[curKey.Key])
									{
										UpgradeTest = false;
									}
									break;
								default:
									// Any key type other than GUID, in any letter case, throws
									// here, before the commit, so nothing from this table is
									// saved.
									throw new Exception(curKey.Type + " is not handled");
							}
						}
						if (UpgradeTest == true)
						{
							myRow = curTargetRow;
							break;
						}
					}
					// If no target row matched, including when the target table is empty, the
					// source row becomes a new row.
					if (UpgradeTest == false)
					{
						myRow = TargetDS.Tables[0].NewRow();
					}
					// Only columns with exactly the same name in both tables are copied. Other
					// target columns keep their defaults, or their existing values on an update.
					foreach (DataColumn myColumn in SourceDS.Tables[0].Columns)
					{
						foreach (DataColumn myColumn2 in TargetDS.Tables[0].Columns)
						{
							if (myColumn2.ColumnName == myColumn.ColumnName)
							{
								myRow[myColumn.ColumnName] = curSourceRow[myColumn.ColumnName];
								break;
							}
						}
					}
					// Only new rows are added. A matched row was changed in place, so Update sends
					// an UPDATE for it rather than an INSERT.
					if (UpgradeTest == false)
					{
						TargetDS.Tables[0].Rows.Add(myRow);
					}
				}
				// Uses the commands generated by the command builder attached in LoadAccessTable.
				// Generated UPDATE commands need a primary key or unique column on the target
				// table.
				mySqlDataAdapter.Update(TargetDS, TableName);
				transaction.Commit();
			}
		}

		/// <summary>
		/// Copies without matching: every source row, already filtered by user for the user tables,
		/// is appended to the target as an insert.
		/// </summary>
		private void CopyTable(
			String TableName, 
			System.Data.OleDb.OleDbConnection SourceConnection, 
			System.Data.OleDb.OleDbConnection TargetConnection, 
			Guid UserID
			)
		{
			DataSet SourceDS;
			DataSet TargetDS;
			DataRow myRow;
			System.Data.OleDb.OleDbDataAdapter mySqlDataAdapter = null;

			System.Data.OleDb.OleDbTransaction transaction;

			// The transaction must be started before the target select so the adapter's command
			// can join it.
			transaction = TargetConnection.BeginTransaction();
			SourceDS = LoadAccessTable(TableName, SourceConnection, UserID);
			TargetDS = LoadAccessTable(TableName, TargetConnection, ref mySqlDataAdapter, transaction);

			foreach (DataRow curSourceRow in SourceDS.Tables[0].Rows)
			{
				myRow = TargetDS.Tables[0].NewRow();
				foreach (DataColumn myColumn in SourceDS.Tables[0].Columns)
				{
					foreach (DataColumn myColumn2 in TargetDS.Tables[0].Columns)
					{
						if (myColumn2.ColumnName == myColumn.ColumnName)
						{
							myRow[myColumn.ColumnName] = curSourceRow[myColumn.ColumnName];
							break;
						}
					}
				}
				TargetDS.Tables[0].Rows.Add(myRow);
			}
			mySqlDataAdapter.Update(TargetDS, TableName);
			transaction.Commit();
		}

		/// <summary>
		/// Opens its own short-lived connection from the string. The fourth restriction, TABLE_TYPE
		/// "TABLE", keeps views and system tables out of the result.
		/// </summary>
		private DataTable GetAccessSchema(String conn)
		{
			DataTable accessSchema;
			System.Data.OleDb.OleDbConnection accessConn;
			object [] tableType = {null , null, null, "TABLE"};
			accessConn = new System.Data.OleDb.OleDbConnection(conn);

			accessConn.Open();

			accessSchema = accessConn.GetOleDbSchemaTable(System.Data.OleDb.OleDbSchemaGuid.Tables,tableType);
			accessConn.Close();
			return accessSchema;
		}

		/// <summary>
		/// Passes the adapter back by ref so the caller can call Update on the same filled DataSet.
		/// The command builder registered on it generates the insert, update and delete commands.
		/// </summary>
		private DataSet LoadAccessTable(
			String TableName, 
			System.Data.OleDb.OleDbConnection pplusConn, 
			ref System.Data.OleDb.OleDbDataAdapter mySqlDataAdapter, 
			System.Data.OleDb.OleDbTransaction transaction
			)
		{
			String SelectSQLTable;
			System.Data.OleDb.OleDbCommand myAccessCommand;
			DataSet mySqlDataSet;
			
			// The table name is inserted as is; callers pass names taken from the schema listings.
			SelectSQLTable = "select * from " + TableName ;
			
			myAccessCommand = new System.Data.OleDb.OleDbCommand (SelectSQLTable, pplusConn);
			myAccessCommand.CommandType = CommandType.Text;
			// The select must carry the open transaction, because OLE DB rejects commands on a
			// connection that has a pending local transaction unless they are enlisted in it.
			myAccessCommand.Transaction = transaction;
			mySqlDataAdapter = new System.Data.OleDb.OleDbDataAdapter (myAccessCommand);
			System.Data.OleDb.OleDbCommandBuilder myAccessCommandBuilder;

			myAccessCommandBuilder = new System.Data.OleDb.OleDbCommandBuilder(mySqlDataAdapter);
			// Add lets Fill create the columns from the query result, so no schema needs to be
			// defined in advance.
			mySqlDataAdapter.MissingSchemaAction = System.Data.MissingSchemaAction.Add;
			
			mySqlDataSet = new DataSet();
			mySqlDataAdapter.Fill(mySqlDataSet, TableName);
			return mySqlDataSet;
		}

		private void butImport_Click(object sender, System.EventArgs e)
		{
			openFileDialog1.CheckFileExists = true;
			openFileDialog1.DefaultExt = "zip";
			openFileDialog1.RestoreDirectory = true;
			if (openFileDialog1.ShowDialog(this) == DialogResult.OK)
			{
				// Only a zip lacking the expected database entry shows the invalid-file message.
				// Other import errors surface as exceptions.
				if (ValidFile(openFileDialog1.FileName))
				{
					if (ImportUser(openFileDialog1.FileName))
					{
						// The list is reloaded so the imported user appears. ImportUser returns
						// true even when unzipping fails, so this reload always follows.
						LoadUsers();
					}
				}
				else
				{
					MessageBox.Show(this, UserImportExportResources.Strings.InvalidImportFile);
				}
			}
		}

		/// <summary>
		/// Verifies that we are dealing with a valid file
		/// </summary>
		private Boolean ValidFile(String FileNameAndPath)
		{
			Boolean valid = false;
            ZALDETIAFileCompressorLib fileCompressor;

			// The compressor's working folder follows the mode, while the check itself looks for
			// the cZipDBName entry using the shared password.
			if (IsTerminalServerUser)
			{
				fileCompressor = new ZALDETIAFileCompressorLib(sBlankDBPath, null);
				valid = fileCompressor.ContainsFile(FileNameAndPath, cPassword, cZipDBName);
			}
			else
			{
				fileCompressor = new ZALDETIAFileCompressorLib(sAppPath, null);
				valid = fileCompressor.ContainsFile(FileNameAndPath, cPassword, cZipDBName);
			}
			return valid;
		}

		/// <summary>
		/// Imports a user
		/// </summary>
		private Boolean ImportUser(String FileNameAndPath)
		{
			DataTable accessSchema;
			DataTable sqlSchema;
			System.Data.OleDb.OleDbConnection pplusConn;
			System.Data.OleDb.OleDbConnection ppconn;
            ZALDETIAFileCompressorLib fileCompressor;

			if (IsTerminalServerUser)
			{
                fileCompressor = new ZALDETIAFileCompressorLib(sBlankDBPath, null);
				// Unzips the archive into the working folder. If this fails, nothing is imported
				// and no message is shown.
				if (fileCompressor.UnZipWithMemoryCache(FileNameAndPath, sBlankDBPath, cPassword))
				{
					ppconn = new System.Data.OleDb.OleDbConnection(AppObject.LocalDataAccess.ConnectionString);
					pplusConn = null;
					try
					{
						ppconn.Open();
						pplusConn = new System.Data.OleDb.OleDbConnection("Provider=Microsoft.Jet.OLEDB.4.0;Jet OLEDB:Database Password=<db-password>;Data Source=" + 
							sBlankDBPath + @"\User.mdb;");
						pplusConn.Open();
						// In the reverse of export, the unzipped file is the source and the local
						// database is the target.
						accessSchema = GetAccessSchema(pplusConn.ConnectionString);
						sqlSchema = GetAccessSchema(ppconn.ConnectionString);
						if (accessSchema.Rows.Count > 0 && sqlSchema.Rows.Count > 0)
						{
							CopyDataForImport(pplusConn, ppconn, accessSchema, sqlSchema);
						}
					}
					finally
					{
						// Closing and deleting the unzipped file happen in finally, so the file is
						// removed even if the merge throws. Deletion errors are ignored.
						if (pplusConn != null)
						{
							pplusConn.Close();
							pplusConn.Dispose();
							pplusConn = null;
						}
						ppconn.Close();
						ppconn.Dispose();
						ppconn = null;
						//delete temp files
						try
						{
							File.Delete(sBlankDBPath + @"\User.mdb");
						}
						catch (Exception)
						{
							// failure is not a concern
						}
					}
				}
			}
			else
			{
				fileCompressor = new ZALDETIAFileCompressorLib(sAppPath, null);
                // Same flow as the terminal-session branch, but it uses the assembly folder for
                // the unzipped file.
                if (fileCompressor.UnZipWithMemoryCache(FileNameAndPath, sAppPath, cPassword))
				{
					ppconn = new System.Data.OleDb.OleDbConnection(AppObject.LocalDataAccess.ConnectionString);
					pplusConn = null;
					try
					{
						ppconn.Open();
						pplusConn = new System.Data.OleDb.OleDbConnection("Provider=Microsoft.Jet.OLEDB.4.0;Jet OLEDB:Database Password=<db-password>;Data Source=" + 
							sAppPath + @"\User.mdb;");
						pplusConn.Open();
						accessSchema = GetAccessSchema(pplusConn.ConnectionString);
						sqlSchema = GetAccessSchema(ppconn.ConnectionString);
						if (accessSchema.Rows.Count > 0 && sqlSchema.Rows.Count > 0)
						{
							CopyDataForImport(pplusConn, ppconn, accessSchema, sqlSchema);
						}
					}
					finally
					{
						if (pplusConn != null)
						{
							pplusConn.Close();
							pplusConn.Dispose();
							pplusConn = null;
						}
						ppconn.Close();
						ppconn.Dispose();
						ppconn = null;
						//delete temp files
						try
						{
							// The unzipped database is removed so that a later import always
							// starts from a freshly unzipped file.
							File.Delete(sAppPath + @"\User.mdb");
						}
						catch (Exception)
						{
							// failure is not a concern
						}
					}
				}
			}
			return true;
		}

		private DataSet LoadAccessTable(
			String TableName, 
			System.Data.OleDb.OleDbConnection pplusConn,
			Guid UserID
			)
		{
			String SelectSQLTable;
			System.Data.OleDb.OleDbCommand myAccessCommand;
			System.Data.OleDb.OleDbDataAdapter mySqlDataAdapter;
			DataSet mySqlDataSet;
			
			// Guid.Empty reads the whole table. Otherwise only tables named USERS and
			// USERSTOCLIENTS, in any letter case, are filtered to the one user.
			if (UserID == Guid.Empty)
			{
				SelectSQLTable = "select * from " + TableName ;
			}
			else
			{
				switch (TableName.ToUpper())
				{
					case "USERS":
						// The Guid is written in its default hyphenated 36-character form inside
						// quotes, so the ID column must match that text form.
						SelectSQLTable = "select * from " + TableName + 
							" where USERID = '" + UserID.ToString() + "'";
						break;
					case "USERSTOCLIENTS":
						SelectSQLTable = "select * from " + TableName + 
							" where UserID = '" + UserID.ToString() + "'";
						break;
					default:
						SelectSQLTable = "select * from " + TableName;
						break;
				}
			}
			
			// No command builder is attached here, so the returned DataSet is only read from,
			// never saved back.
			myAccessCommand = new System.Data.OleDb.OleDbCommand (SelectSQLTable, pplusConn);
			myAccessCommand.CommandType = CommandType.Text;
			mySqlDataAdapter = new System.Data.OleDb.OleDbDataAdapter (myAccessCommand);
			
			mySqlDataSet = new DataSet();
			mySqlDataAdapter.Fill(mySqlDataSet, TableName);
			return mySqlDataSet;
		}
	}
}
