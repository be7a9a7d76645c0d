/*
 * Imports the rows of a chosen dBase file into the ItemMaster table of a SQL Server database,
 * under a newly created inventory group. DoImport shows a file dialog, splits the path into folder
 * and file name, and queues StartImport on the thread pool while a modal ImportStatus form shows
 * progress. StartImport asks XmlParser for the table definition that matches the file name and, on
 * success, calls ImportTable. ImportTable deletes existing groups of the same name, saves the new
 * group, converts each dBase row through the field mappings, and sends all rows in one adapter
 * update inside a single transaction. The methods pass state to each other through static fields
 * rather than parameters.
 */
using System;
using System.IO;
using System.Windows.Forms;
using System.Collections;
using System.Threading;
using System.Data;
using System.Data.SqlClient;


namespace ZALDETIA.InventoryManager
{
	public class ImportFromDbf
	{
		/// <summary>
		/// Set by both the constructor and DoImport; ImportTable opens its SQL connection with it.
		/// </summary>
		private static string m_sConnectionString;
		private static string m_sDirectory;
		/// <summary>
		/// File name without its folder; XmlParser matches it against the table definitions,
		/// ignoring case.
		/// </summary>
		private static string m_sFileName;
		/// <summary>
		/// Written by CancelImport when the form raises its cancel event and read once per row by
		/// ImportTable on the pool thread; DoImport resets it before each run.
		/// </summary>
		private static bool m_bCancelled;
		/// <summary>
		/// Chooses which DeleteItemGroup and DeleteItem overload gets the IDs read from the
		/// database: the int one when true, the Guid one when false.
		/// </summary>
		private static bool m_bUseFENMEROSchema;
		/// <summary>
		/// Created in ImportTable and given to every SqlCommand there and in the helpers below,
		/// because commands on a connection with an open local transaction must be enlisted in it.
		/// </summary>
		private static SqlTransaction m_oTransaction;
		/// <summary>
		/// Only stores into static fields, so these settings apply to every later static call,
		/// including DoImport.
		/// </summary>
		public ImportFromDbf(string SqlConnectionString, bool UseFENMEROSchema) 
		{
			m_sConnectionString = SqlConnectionString;
			m_bUseFENMEROSchema = UseFENMEROSchema;
		}

		/// <summary>
		/// Runs on a thread-pool thread. The state object is the ImportStatus form, used through
		/// IImportThread for status text, progress and the OK button.
		/// </summary>
		private static void StartImport(object sender)
		{
			bool bSuccess = false;
			IImportThread oTStatus = sender as IImportThread;
			StartImportStatus eStatus = StartImportStatus.None;

			// set up the progress steps: load xml, load dbf, set up import
			oTStatus.SetupProgressBar(0, 4, 1);

			// step 1: load xml file
			oTStatus.Status = "Loading table definition...";
			TableConversionDefinition oDefinition = XmlParser.VerifyTable(oTStatus, m_sFileName, ref eStatus);
			oTStatus.UpdateProgressBar();
			switch(eStatus)
			{
				case StartImportStatus.Success:
					// step 2: start the import
					oTStatus.Status = "Starting import...";
					// ImportTable returns false on any exception that reaches its outer catch,
					// including a user cancel.
					if(ImportTable(oTStatus, oDefinition, m_sDirectory))
					{
						oTStatus.Status = "Successfully imported file " + m_sFileName;
						bSuccess = true;
					} 
					else 
					{
						oTStatus.Status = "Error occurred: Failed to import table; please check the import.log file in your application directory for problems.";
						bSuccess = false;
					}
					break;
				case StartImportStatus.XmlError:
					oTStatus.Status = "Error parsing ImportDBF.config.  Please check the file and try again.";
					bSuccess = false;
					break;
				case StartImportStatus.NotFound:
					oTStatus.Status = "Error occurred: A table definition for chosen dbf file was not found in ImportDBF.config.";
					bSuccess = false;
					break;
				case StartImportStatus.NotImportable:
					oTStatus.Status = "Error occurred: The table definition for the chosen dbf file is marked as not importable.";
					bSuccess = false;
					break;
				default:
					oTStatus.Status = "Error occurred: Failed to load table definition; please check ImportDBF.config for errors.";
					bSuccess = false;
					break;
			} // end switch

			// cleanup
			oTStatus.FinishProgressBar();
			oTStatus.ImportSuccess = bSuccess;
			// The button is enabled through BeginInvoke because this code runs off the UI thread;
			// the IsHandleCreated check skips the call when the form has no window handle.
			if(oTStatus.OKButton.IsHandleCreated)
				oTStatus.OKButton.BeginInvoke(new MethodInvoker(delegate { oTStatus.OKButton.Enabled = true; }));
		} // end method StartImport()

		#region Import

		/// <summary>
		/// Works on static state. m_sConnectionString and m_bCancelled are reset here, but
		/// m_bUseFENMEROSchema keeps whatever the last constructor call set.
		/// </summary>
		public static void DoImport(string ConnectionString)
		{
			m_sConnectionString = ConnectionString;
			m_bCancelled = false;

			// get directory to import from
			OpenFileDialog dlgOpen = new OpenFileDialog();
			dlgOpen.CheckFileExists = true;
			dlgOpen.CheckPathExists = true;
			dlgOpen.DefaultExt = "dbf";
			dlgOpen.Multiselect = false;
			dlgOpen.RestoreDirectory = true;
			dlgOpen.Title = "Choose input file";
			dlgOpen.ValidateNames = true;
			// Blocks until the user picks a file; any result other than OK ends the method without
			// importing.
			DialogResult dialogResult = dlgOpen.ShowDialog();
			if(dialogResult == DialogResult.OK) 
			{
				// Splits at the last backslash: "C:\data\items.dbf" gives the folder "C:\data".
				m_sDirectory = dlgOpen.FileName.Substring(0, dlgOpen.FileName.LastIndexOf("\\"));
				// Length minus index minus one is the count of characters after the backslash: for
				// "C:\data\items.dbf" the length is 17 and the index is 7, so 9 characters are
				// taken, "items.dbf".
				m_sFileName = dlgOpen.FileName.Substring(dlgOpen.FileName.LastIndexOf("\\") + 1, dlgOpen.FileName.Length - dlgOpen.FileName.LastIndexOf("\\") - 1);
				ImportStatus importStatusForm = new ImportStatus();
				// Wired before the worker is queued, so a cancel click at any point of the run
				// reaches CancelImport.
				importStatusForm.CancelImport +=new ZALDETIA.InventoryManager.ImportStatus.OnCancelImportHandler(CancelImport);
				importStatusForm.Status = "Initializing...";
				// Queued before ShowDialog because ShowDialog blocks this thread until the form
				// closes; the same form object is both the worker's state and its progress sink.
				ThreadPool.QueueUserWorkItem( new WaitCallback(ImportFromDbf.StartImport), importStatusForm);
				importStatusForm.ShowDialog();
			} // end if(dialogResult == OK)
		} // end method DoImport()

		/// <summary>
		/// Only sets the flag, so the worker stops at the start of its next row by throwing, and
		/// the transaction is never committed.
		/// </summary>
		private static void CancelImport(IImportThread oTStatus) 
		{
			m_bCancelled = true;
			oTStatus.Status = "Cancelling import...";
		}

		/// <summary>
		/// Uses an ODBC connection to the dBase folder and a SQL connection with one transaction.
		/// That transaction covers the group delete, the group insert and every item insert, so
		/// only a run that reaches the commit keeps any change. A conversion error in one field
		/// does not abort the run: the field gets a marker value (string "ERROR", numbers -1, bool
		/// false), and the row and column are appended to sImportLog. Returns true only after the
		/// commit.
		/// </summary>
		private static bool ImportTable(IImportThread oTStatus, TableConversionDefinition Definition, string Directory)
		{
			bool bReturn = false;	// success or not?
			string sImportLog = "";
			string sSql = "";

			// step 2: import table
			OdbcConnection oOleDbConn = new OdbcConnection("Driver={Microsoft dBase Driver (*.dbf)};DBQ=" + Directory);
			oOleDbConn.Open();
			SqlConnection oSqlConn = new SqlConnection(m_sConnectionString);
			oSqlConn.Open();
			m_oTransaction = oSqlConn.BeginTransaction();
            
			OdbcCommand oCommand;
			OdbcDataReader oDataReader;
			DataSet oDataSet = new DataSet();
			DataRow oRow;
			try 
			{
				// I choose to erase all preexisting groups and items that have the group name
				// being imported, this is pretty drastic, but the only way to work with non-unique
				// item numbers behind this schema.  Luckily this action will not be done all too often.
				DeleteInventoryItemGroup(oTStatus, Definition.Name, oSqlConn); // delete all groups and all items with the chosen name
				// insert into DBDesc
				InventoryItemGroup oGroup = new InventoryItemGroup();
				// A fresh GUID string; every imported row copies it into its GroupID column.
				oGroup.GroupID = Guid.NewGuid().ToString();
				oGroup.Name = Definition.Name;
				oTStatus.Status = "Saving group " + oGroup.Name;
				SaveInventoryItemGroup(oTStatus, oGroup, oSqlConn);
				oTStatus.UpdateProgressBar();

				// count of table
				sSql = "SELECT COUNT(*) FROM " + Definition.Name;
				oCommand = new OdbcCommand(sSql, oOleDbConn);
				oDataReader = oCommand.ExecuteReader();
				if(oDataReader.Read()) 
				{
					// Sets the bar range to the row count so each row advances one step; the
					// unboxing cast needs the driver to return the count as an Int32.
					oTStatus.SetupProgressBar(0, (int)oDataReader[0], 1);
				}
				oDataReader.Close();
				
				// get type of data (for lookups)				
				sSql = "SELECT * FROM " + Definition.Name;
				oCommand = new OdbcCommand(sSql, oOleDbConn);
				// This reader stays open for the whole loop; the SQL work runs on the other
				// connection, so the two do not conflict.
				oDataReader = oCommand.ExecuteReader();
				// get table adapters
				sSql = "SELECT * FROM ItemMaster WHERE ID = '" + string.Empty + "'";
				SqlCommand oSqlComm = new SqlCommand(sSql, oSqlConn, m_oTransaction);
				SqlDataAdapter oSqlAdap = new SqlDataAdapter(oSqlComm);
				SqlCommandBuilder oBuilder = new SqlCommandBuilder(oSqlAdap);
				oSqlAdap.Fill(oDataSet, "ItemMaster");

				// do actual import:
				int iCount = 0;
				oTStatus.Status = "Importing data...";
				while(oDataReader.Read()) 
				{
					// Checked before each row, so a cancel takes effect between rows; the
					// exception jumps to the outer catch and skips the commit.
					if(m_bCancelled)
						throw new Exception("Import cancelled by user");
					iCount++;
					oTStatus.UpdateProgressBar();
					// ID and GroupID are set here; the mappings fill every other column by
					// NewFieldName.
					oRow = oDataSet.Tables["ItemMaster"].NewRow();
					oRow["ID"] = Guid.NewGuid().ToString();
					oRow["GroupID"] = oGroup.GroupID;
					// convert from DataReader to DataTable
					for(int i = 0; i < Definition.FieldMappings.Count; i++) 
					{
						FieldMapping oFm = (FieldMapping)Definition.FieldMappings[i];
						// Catches errors outside the type-specific handlers, such as a
						// NewFieldName that is not an ItemMaster column or a mapping with no
						// original fields. The column is then left unset, and no log entry is
						// written.
						try
						{
							// The first original field gives the starting value; later fields in
							// the list are combined with it.
							OriginalField oOrigField = (OriginalField)oFm.OriginalFieldNames[0];
							// XmlParser lowercases FieldType; a type with no matching case leaves
							// the column unset.
							switch(oFm.FieldType)
							{
								case "string":
									string sValue = "";
									try
									{
										switch(oOrigField.FieldType)
										{
											// The first lookup value is joined with later ones by
											// spaces. For example, BRAND "Acme", MODEL "X1" and a
											// static "kit" give "Acme X1 kit". Null later lookups
											// are skipped, but a null first lookup gives ""
											// whatever follows.
											case OriginalFieldType.Lookup:
												if(oDataReader[oOrigField.FieldName] != DBNull.Value)
												{
													sValue = oDataReader[oOrigField.FieldName].ToString();
													// if field mappings been found
													for(int k = 1; k < oFm.OriginalFieldNames.Count; k++) 
													{
															oOrigField = (OriginalField)oFm.OriginalFieldNames[k];
                                                            // if this is a lookup (stupid to specify a field type here)
															if(oOrigField.FieldType == OriginalFieldType.Lookup)
															{
																if(oDataReader[oOrigField.FieldName] != DBNull.Value) 
																{
																	sValue += " " + oDataReader[oOrigField.FieldName].ToString();
																}
															}
															//else if this is static (this would be silly, but a waste not to allow it)
															else if(oOrigField.FieldType == OriginalFieldType.Static) 
															{
																sValue += " " + oOrigField.FieldValue;
															}
													}
												} 
												else 
												{
													sValue = "";
												}
												break;
											case OriginalFieldType.Static:
												sValue = oOrigField.FieldValue;
												break;
											default:
												throw new Exception("A string field cannot be of type " +oOrigField.FieldType.ToString());
										}
									}
									catch(Exception exc) 
									{
										// The status shows the error, the row and the 1-based
										// column go into the log, and the cell gets the marker
										// "ERROR".
										oTStatus.Status = "Exception occurred (row " + iCount.ToString() + ", col " + (i+1).ToString() + "): " + exc.Message;
										sImportLog += "Error on row " + iCount.ToString() + ", column " + (i+1).ToString() + "\n";
										sValue = "ERROR";
									}
                                    oRow[oFm.NewFieldName] = sValue;
									break;
								case "int":
									int iValue = 0;
									try
									{
										switch(oOrigField.FieldType)
										{
											case OriginalFieldType.Lookup:
												if(oDataReader[oOrigField.FieldName] != DBNull.Value)
												{
													// Later fields are applied strictly left to right,
													// with no precedence. For example, a start of 10,
													// then Add 5, then Multiply 2 gives 30. A null
													// operand is skipped. A later field of a kind not in
													// the switch is read and converted but changes
													// nothing.
													iValue = Convert.ToInt32(oDataReader[oOrigField.FieldName]);
													// if field mappings been found
													for(int k = 1; k < oFm.OriginalFieldNames.Count; k++) 
													{
														oOrigField = (OriginalField)oFm.OriginalFieldNames[k];
														if(oDataReader[oOrigField.FieldName] != DBNull.Value) 
														{
														  int iTemp = Convert.ToInt32(oDataReader[oOrigField.FieldName]);
														  switch(oOrigField.FieldType) 
														  {
														    case OriginalFieldType.Add:
															  iValue += iTemp;
															  break;
														    case OriginalFieldType.Subtract:
															  iValue -= iTemp;
															  break;
														    case OriginalFieldType.Multiply:
															  iValue *= iTemp;
															  break;
														    case OriginalFieldType.Divide:
															  iValue /= iTemp;
															  break;
														  } // end switch(oOrigField.FieldType)
														} // end if(oDataReader[oOrigField.FieldName] != DBNull.Value) 
													} // end for
												} // end if(oDataReader[oOrigField.FieldName] != DBNull.Value)
												else 
												{
													iValue = 0;
												}
												break;
											case OriginalFieldType.Static:
												iValue = int.Parse(oOrigField.FieldValue);
												break;
											default:
												throw new Exception("An int field must first have a lookup field defined; " + oOrigField.FieldType.ToString() + " is not a valid type for the first field.");
										}
									}
									catch(Exception exc) 
									{
										oTStatus.Status = "Exception occurred (row " + iCount.ToString() + ", col " + (i+1).ToString() + "): " + exc.Message;
										sImportLog += "Error on row " + iCount.ToString() + ", column " + (i+1).ToString() + "\n";
										iValue = -1;
									}
									oRow[oFm.NewFieldName] = iValue;
									break;
								case "double":
									double dValue = 0;
									try
									{
										switch(oOrigField.FieldType)
										{
											case OriginalFieldType.Lookup:
												if(oDataReader[oOrigField.FieldName] != DBNull.Value)
												{
													// The direct unboxing cast needs the reader to
													// return a Double; any other numeric type throws
													// InvalidCastException, which the catch below turns
													// into -1.
													dValue = (double)oDataReader[oOrigField.FieldName];
													// if field mappings been found
													for(int k = 1; k < oFm.OriginalFieldNames.Count; k++) 
													{
														oOrigField = (OriginalField)oFm.OriginalFieldNames[k];
														if(oDataReader[oOrigField.FieldName] != DBNull.Value) 
														{
														  double dTemp = (double)oDataReader[oOrigField.FieldName];
														  switch(oOrigField.FieldType) 
														  {
														    case OriginalFieldType.Add:
															  dValue += dTemp;
															  break;
														    case OriginalFieldType.Subtract:
															  dValue -= dTemp;
															  break;
														    case OriginalFieldType.Multiply:
															  dValue *= dTemp;
															  break;
														    case OriginalFieldType.Divide:
															  dValue /= dTemp;
															  break;
														  } // end switch(oOrigField.FieldType)
														} // end if(oDataReader[oOrigField.FieldName] != DBNull.Value) 
													} // end for
												} // end if(oDataReader[oOrigField.FieldName] != DBNull.Value)
												else 
												{
													dValue = 0;
												}
												break;
											case OriginalFieldType.Static:
												dValue = double.Parse(oOrigField.FieldValue);
												break;
											default:
												throw new Exception("ERROR (" + oOrigField.FieldName + "): An double field must first have a lookup field defined; " + oOrigField.FieldType.ToString() + " is not a valid type for the first field.");
										}
									}
									catch(Exception exc) 
									{
										oTStatus.Status = "Exception occurred (row " + iCount.ToString() + ", col " + (i+1).ToString() + "): " + exc.Message;
										sImportLog += "Error on row " + iCount.ToString() + ", column " + (i+1).ToString() + "\n";
										dValue = -1;
									}
									oRow[oFm.NewFieldName] = dValue;
									break;
								case "float":
									// "float" is handled the same way as "double" and stored as a
									// double.
									double fValue = 0;
									try
									{
										switch(oOrigField.FieldType)
										{
											case OriginalFieldType.Lookup:
												if(oDataReader[oOrigField.FieldName] != DBNull.Value)
												{
													fValue = (double)oDataReader[oOrigField.FieldName];
													// if field mappings been found
													for(int k = 1; k < oFm.OriginalFieldNames.Count; k++) 
													{
														oOrigField = (OriginalField)oFm.OriginalFieldNames[k];
														if(oDataReader[oOrigField.FieldName] != DBNull.Value) 
														{
														  double dTemp = (double)oDataReader[oOrigField.FieldName];
														  switch(oOrigField.FieldType) 
														  {
														    case OriginalFieldType.Add:
															  fValue += dTemp;
															  break;
														    case OriginalFieldType.Subtract:
															  fValue -= dTemp;
															  break;
														    case OriginalFieldType.Multiply:
															  fValue *= dTemp;
															  break;
														    case OriginalFieldType.Divide:
															  fValue /= dTemp;
															  break;
														  } // end switch(oOrigField.FieldType)
														} // end if(oDataReader[oOrigField.FieldName] != DBNull.Value) 
													} // end for
												} // end if(oDataReader[oOrigField.FieldName] != DBNull.Value)
												else 
												{
													fValue = 0;
												}
												break;
											case OriginalFieldType.Static:
												fValue = double.Parse(oOrigField.FieldValue);
												break;
											default:
												throw new Exception("ERROR (" + oOrigField.FieldName + "): An double field must first have a lookup field defined; " + oOrigField.FieldType.ToString() + " is not a valid type for the first field.");
										}
									}
									catch(Exception exc) 
									{
										oTStatus.Status = "Exception occurred (row " + iCount.ToString() + ", col " + (i+1).ToString() + "): " + exc.Message;
										sImportLog += "Error on row " + iCount.ToString() + ", column " + (i+1).ToString() + "\n";
										fValue = -1;
									}
									oRow[oFm.NewFieldName] = fValue;
									break;
								case "bool":
									bool bValue = false;
									try
									{
										switch(oOrigField.FieldType)
										{
											case OriginalFieldType.Lookup:
												if(oDataReader[oOrigField.FieldName] != DBNull.Value)
												{
													// Converting through a string accepts only "True" or
													// "False" in any case; other text such as "1"
													// throws, and the catch stores false with a log
													// entry. A null lookup gives false with no log
													// entry.
													bValue = Convert.ToBoolean(Convert.ToString(oDataReader[oOrigField.FieldName]));
												}
												break;
											case OriginalFieldType.Static:
												bValue = Convert.ToBoolean(oOrigField.FieldValue);
												break;
											default:
												throw new Exception("ERROR (" + oOrigField.FieldName + "): A bool field must be either lookup or static.");
										}
									}
									catch(Exception exc) 
									{
										oTStatus.Status = "Exception occurred (row " + iCount.ToString() + ", col " + (i+1).ToString() + "): " + exc.Message;
										sImportLog += "Error on row " + iCount.ToString() + ", column " + (i+1).ToString() + "\n";
										bValue = false;
									}
									oRow[oFm.NewFieldName] = bValue;
									break;
							} // end switch(oFm.FieldType)
						} // end try
						catch(Exception exc) 
						{
							oTStatus.Status = "Exception occurred: " + exc.Message;
						}
					} // end for(i)
					// Rows build up in memory; nothing is written to ItemMaster until Update runs
					// after the loop.
					oDataSet.Tables["ItemMaster"].Rows.Add(oRow);
				} // end while()
                
				oDataReader.Close();
				// Runs after the reader is closed; all rows are inserted in this one call and then
				// committed together.
				oSqlAdap.Update(oDataSet, "ItemMaster");
				m_oTransaction.Commit();
				bReturn = true;
			} // end try
			catch(Exception exc) 
			{
				// The commit is skipped, so none of the deletes or inserts are kept.
				oTStatus.Status = "Exception occurred: " + exc.Message;
				bReturn = false;
			}
			finally
			{
				oOleDbConn.Close();
				// Closing a SqlConnection with a pending transaction rolls that transaction back,
				// which is how failed and cancelled runs are undone.
				oSqlConn.Close();
			}
			// A cancelled run closes the status form from here; otherwise the form stays open for
			// StartImport to report the result.
			if(m_bCancelled) 
			{
				oTStatus.CloseForm(false);
			} 
			else 
			{
				oTStatus.ImportSuccess = true;
			}
            return bReturn;
		} // end method ImportTable()

		#region DB Methods
		/// <summary>
		/// Selects the group by GroupID and updates the row if found, or adds a new one; Update
		/// then runs the UPDATE or INSERT that SqlCommandBuilder generates. ImportTable passes a
		/// new GUID, so the insert branch is the one it normally takes.
		/// </summary>
		private static void SaveInventoryItemGroup(IImportThread oTStatus, InventoryItemGroup Group, SqlConnection m_oConn) 
		{
			string sSql = "SELECT * FROM InventoryItemGroup WHERE GroupID = @GroupID";
			SqlCommand oCommand = new SqlCommand(sSql, m_oConn, m_oTransaction);
			oCommand.Parameters.AddWithValue("@GroupID", Group.GroupID.ToString());
			SqlDataAdapter oAdapter = new SqlDataAdapter(oCommand);
			SqlCommandBuilder oBuilder = new SqlCommandBuilder(oAdapter);
			DataSet oDataSet = new DataSet();
			oAdapter.Fill(oDataSet, "InventoryItemGroup");
			DataRow oRow;
			bool bInsert;
			if(oDataSet.Tables["InventoryItemGroup"].Rows.Count > 0) 
			{
				oRow = oDataSet.Tables["InventoryItemGroup"].Rows[0];
				bInsert = false;
			}
			else 
			{
				oRow = oDataSet.Tables["InventoryItemGroup"].NewRow();
				bInsert = true;
			}
			oRow["GroupID"] = Group.GroupID;
			oRow["Name"] = Group.Name;
			if(bInsert) 
			{
				oDataSet.Tables["InventoryItemGroup"].Rows.Add(oRow);
			}
			oAdapter.Update(oDataSet, "InventoryItemGroup");
		}

		/// <summary>
		/// Deletes every group row whose Name equals GroupName, together with its items; if no rows
		/// match, nothing happens. A null name is sent as "" so the parameter still has a value.
		/// </summary>
		private static void DeleteInventoryItemGroup(IImportThread oTStatus, string GroupName, SqlConnection m_oConn) 
		{
			// get id of groups with this name
			string sSql;		// sql to execute
			SqlCommand oComm;	// command object
			SqlDataReader oRdr;	// datareader object
			ArrayList alist = new ArrayList();
			sSql = "SELECT GroupID FROM InventoryItemGroup WHERE Name = @Name";
			oComm = new SqlCommand(sSql, m_oConn, m_oTransaction);
			oComm.Parameters.AddWithValue("@Name", GroupName ?? "");
			oRdr = oComm.ExecuteReader();
			
			// add all to array to avoid opening two readers
			while(oRdr.Read())
			{
				alist.Add(System.Convert.ToString(oRdr["GroupID"]));
			}
			oRdr.Close();
			for(int i=0; i < alist.Count; i++)
			{
				string sGroupID = System.Convert.ToString(alist[i]);
				// Runs only after the reader is closed, because each delete issues its own
				// commands on the same connection.
				DeleteItemGroup(oTStatus, sGroupID, m_oConn);
			}
		}

		/// <summary>
		/// GroupID arrives as text from the InventoryItemGroup column. Without the FENMERO flag it
		/// must be in GUID format; otherwise the Guid constructor throws and aborts the whole
		/// import.
		/// </summary>
		private static void DeleteItemGroup(IImportThread oTStatus, string GroupID, SqlConnection m_oConn) 
		{
			// Under the FENMERO schema the IDs are integers. The Guid constructor would throw on them.
			if(m_bUseFENMEROSchema)
				DeleteItemGroup(oTStatus, System.Convert.ToInt32(GroupID), m_oConn);
			else
				DeleteItemGroup(oTStatus, new Guid(GroupID), m_oConn);
		}

		private static void DeleteItemGroup(IImportThread oTStatus, int GroupID, SqlConnection m_oConn) 
		{}

		/// <summary>
		/// Deletes the group's items first and then the group row itself, all inside the import
		/// transaction.
		/// </summary>
		private static void DeleteItemGroup(IImportThread oTStatus, Guid GroupID, SqlConnection m_oConn) 
		{
			// get id of items in this group
			string sSql;		// sql to execute
			SqlCommand oComm;	// command object
			SqlDataReader oRdr;	// datareader object
			ArrayList alist = new ArrayList();
			sSql = "SELECT ID FROM ItemMaster WHERE GroupID = '" + GroupID.ToString() + "'";
			oComm = new SqlCommand(sSql, m_oConn, m_oTransaction);
			oRdr = oComm.ExecuteReader();

			// add all to array to avoid opening two readers
			while(oRdr.Read())
			{
				alist.Add(System.Convert.ToString(oRdr["ID"]));
			}
			oRdr.Close();
			for(int i=0; i < alist.Count; i++)
			{
				string sItemID = System.Convert.ToString(alist[i]);
				DeleteItem(oTStatus, sItemID, m_oConn);
			}

			sSql = "DELETE FROM InventoryItemGroup WHERE GroupID = '" + GroupID.ToString() + "'";
			oComm = new SqlCommand(sSql, m_oConn, m_oTransaction);
			oComm.ExecuteNonQuery();
		}

		/// <summary>
		/// Chooses the overload the same way DeleteItemGroup does, from the flag set by the
		/// constructor.
		/// </summary>
		private static void DeleteItem(IImportThread oTStatus, string ItemID, SqlConnection m_oConn) 
		{
			if(m_bUseFENMEROSchema)
				DeleteItem(oTStatus, System.Convert.ToInt32(ItemID), m_oConn);
			else
				DeleteItem(oTStatus, new Guid(ItemID), m_oConn);
		}

		private static void DeleteItem(IImportThread oTStatus, int ItemID, SqlConnection m_oConn) 
		{}

		private static void DeleteItem(IImportThread oTStatus, Guid ItemID, SqlConnection m_oConn)
		{
			// Removes the item and then its vendor part links. Both run as separate statements
			// within the import transaction.
			string sSql = "DELETE FROM ItemMaster WHERE ID = '" + ItemID.ToString() + "'";
			SqlCommand oComm = new SqlCommand(sSql, m_oConn, m_oTransaction);
			oComm.ExecuteNonQuery();
			sSql = "DELETE FROM VendorParts WHERE ItemID = '" + ItemID.ToString() + "'";
			oComm = new SqlCommand(sSql, m_oConn, m_oTransaction);
			oComm.ExecuteNonQuery();
		}
#endregion
		#endregion
		
	} // end class ImportFromDbf
} // end namespace ZALDETIA.InventoryManager
