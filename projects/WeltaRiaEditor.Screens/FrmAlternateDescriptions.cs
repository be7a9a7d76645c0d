/*
 * Shows a dialog for editing per-client alternate names for tree nodes and window sets, stored in
 * the TreeToClient table. Initialize must run after construction: it stores the application
 * object, creates the lookup tables and list, and calls LoadData, which fills the three combo
 * boxes and the list view from the database. Adding and removing rows keeps three collections in
 * step: the save list, the list view items and the key table used to catch duplicates. Accepting
 * calls SaveData, which rewrites the whole table from the save list inside one transaction.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.Data.SqlClient;
using System.Drawing;
using System.Windows.Forms;

namespace WeltaRiaEditor
{
	/// <summary>
	/// Summary description for frmAlternateDescriptions.
	/// </summary>
	public class frmAlternateDescriptions : Form
	{
		#region private_vars
        /// <summary>
        /// Set by Initialize; supplies configuration, the form icon and the open SQL connections
        /// used by LoadData and SaveData.
        /// </summary>
        private EditorAppObject _appObject;
		/// <summary>
		/// Singular label for clients from configuration; relabels lblClient and fills the
		/// missing-client validation message.
		/// </summary>
		private string m_sClientOverrideString;
		/// <summary>
		/// Window set ID to name; GenerateListViewItem reads it for the window set column.
		/// </summary>
		private Hashtable m_oWSIDDescriptions;
		/// <summary>
		/// Maps each window set combo item object to its integer ID, so AddRow can turn
		/// cboWindowSets.SelectedItem back into an ID.
		/// </summary>
		private Hashtable m_oCboToWSIDs;

		/// <summary>
		/// Tree node ID to name, read by GenerateListViewItem for the tree node column.
		/// </summary>
		private Hashtable m_oTreeNodeDescriptions;
		/// <summary>
		/// Tree node combo item to tree node ID, read by AddRow.
		/// </summary>
		private Hashtable m_oCboToTreeNodes;

		/// <summary>
		/// Client Guid to client name; supplies the first column text of every list view row.
		/// </summary>
		private Hashtable m_oClients;
		/// <summary>
		/// Client combo item to client Guid; AddRow casts the lookup result to Guid, which relies
		/// on ValidateFields having required a client selection.
		/// </summary>
		private Hashtable m_oCboToClients;
		/// <summary>
		/// GenerateKey strings mapped to their list view items; AddRow checks it to reject
		/// duplicates, and LoadData and btnRemove_Click keep it matching the list.
		/// </summary>
		private Hashtable m_oObjectsAlreadyAdded;

		/// <summary>
		/// The descriptions SaveData writes back; each list view item's Tag holds the same object,
		/// which is how removal finds the entry.
		/// </summary>
		private List<clsAlternateDescriptions> m_oAlternateDescriptionsList;
		#endregion

        #region constructor/destructor
		/// <summary>
		/// Only builds the controls; the collections stay null until Initialize runs.
		/// </summary>
		public frmAlternateDescriptions()
		{
			InitializeComponent();
		}
		#endregion
	
        #region onClick Events
		#region btnAdd_Click
		private void btnAdd_Click(object sender, EventArgs e)
		{
			AddRow();
		}
		#endregion

		#region btnClear_Click
		private void btnClear_Click(object sender, EventArgs e)
		{
			ClearFields();
		}
		#endregion
	   
		#region btnRemove_Click
		private void btnRemove_Click(object sender, EventArgs e)
		{
			// For each selected item the Tag object is taken out of the save list and its key out
			// of the duplicate table before the row leaves the list view; the first failure shows
			// a message and returns, leaving any later selected items in place.
			if(lvwAlternateDescriptions.SelectedItems.Count != 0 && lvwAlternateDescriptions.SelectedItems.Count > 0)
			{
				// Pluralises the error text: one selected row gives "item", two or more give
				// "items".
				string sRemovingString="item";
				if(lvwAlternateDescriptions.SelectedItems.Count > 1)
					sRemovingString+="s";
				foreach(ListViewItem oItem in lvwAlternateDescriptions.SelectedItems)
				{
					try
					{
                        m_oAlternateDescriptionsList.Remove((clsAlternateDescriptions)oItem.Tag);
						m_oObjectsAlreadyAdded.Remove(GenerateKey((clsAlternateDescriptions)oItem.Tag));
						lvwAlternateDescriptions.Items.Remove(oItem);
					}
					catch(Exception oEx)
					{
						MessageBox.Show("There was an error removing the selected "+sRemovingString+".\n" + oEx.Message,"Remove Items",MessageBoxButtons.OK,MessageBoxIcon.Error);
						return;
					}
				}
			}
		}
		#endregion

		#region btnAccept_Click
		private void btnAccept_Click(object sender, EventArgs e)
		{
			// The form stays open when SaveData returns false, so the user can retry with the list
			// still intact.
			if(SaveData())
				Close();
			else
				MessageBox.Show("There was an error saving data.  Please try again.","Save Data",MessageBoxButtons.OK,MessageBoxIcon.Error);
		}
		#endregion

		#region btnCancel_Click
		private void btnCancel_Click(object sender, EventArgs e)
		{
			if(MessageBox.Show("Are you sure you would like to cancel?","Cancel",MessageBoxButtons.YesNo,MessageBoxIcon.Information) == DialogResult.Yes)
				Close();
		}
		#endregion
		#endregion

        #region Public Methods
		
        #region Initialize
		/// <summary>
		/// Must be called once before the form is used: the lookup tables and save list are created
		/// only here, so any handler run earlier would hit null fields.
		/// </summary>
		public void Initialize(EditorAppObject AO)
		{
			_appObject = AO;

			//get the override designation
			m_sClientOverrideString		= AO.Config.ClientOverrideNameSingular;

            //get the icon from the application object
            if (AO.AppIcon != null)
            {
                Icon = AO.AppIcon;
            }

			m_oAlternateDescriptionsList = new List<clsAlternateDescriptions>();
			m_oWSIDDescriptions			= new Hashtable();
			m_oCboToWSIDs				= new Hashtable();
			m_oTreeNodeDescriptions		= new Hashtable();
			m_oCboToTreeNodes			= new Hashtable();
			m_oClients					= new Hashtable();
			m_oCboToClients				= new Hashtable();
			m_oObjectsAlreadyAdded		= new Hashtable();

			// An empty override string leaves the label text from the designer resources.
			if(m_sClientOverrideString.Length > 0)
				lblClient.Text = m_sClientOverrideString + ":";

			// Comes last because LoadData fills the tables created just above.
			LoadData();
		}
		#endregion
		#endregion

        #region Private Methods
		
        #region LoadData
		/// <summary>
		/// Reads four result sets into DataSets, then fills the lookups, combos and list view; if
		/// either connection string is empty it shows an error and closes the form before querying.
		/// </summary>
		private void LoadData()
		{
			DataSet oWSSets;
			DataSet oTreeNodes;
			DataSet oClients;
			DataSet oTreeNodesToClients;

			string sSQLExec="";

            if (string.IsNullOrEmpty(_appObject.Config.PPlusConnectionString))
            {
                MessageBox.Show("There is no active connection to the SQL server, if this problem persists, please contact your system administrator.", "Connection Error", MessageBoxButtons.OK, MessageBoxIcon.Error);
                Close();
                return;
            }

            if (string.IsNullOrEmpty(_appObject.Config.BraberenConnectionString))
            {
                MessageBox.Show("There is no active connection to the SQL server, if this problem persists, please contact your system administrator.", "Connection Error", MessageBoxButtons.OK, MessageBoxIcon.Error);
				Close();
				return;
            }

            #region Variable definitions
            // Window sets, tree nodes and existing TreeToClient rows come from this connection;
            // clients come from the GetOpenCPConnection connection further down.
            using (SqlConnection oConnection = _appObject.GetOpenBrandPPConnection())
			{
				//first load the window sets
				sSQLExec="Select WindowSetID, NAME from WindowSets";
				using (SqlCommand oSelect = new SqlCommand(sSQLExec,oConnection))
				{
					oSelect.CommandType=CommandType.Text;
					SqlDataAdapter oSelAdapt = new SqlDataAdapter(oSelect);
					// AddWithKey makes Fill also bring primary key information into the DataTable
					// schema.
					oSelAdapt.MissingSchemaAction = MissingSchemaAction.AddWithKey;
					new SqlCommandBuilder(oSelAdapt);
					oWSSets = new DataSet();
					oSelAdapt.Fill(oWSSets, "WindowSets");
				}
			
				//next load the tree nodes
				sSQLExec="Select ID, Name from tree";
				using (SqlCommand oSelect = new SqlCommand(sSQLExec,oConnection))
				{
					oSelect.CommandType=CommandType.Text;
					SqlDataAdapter oSelAdapt = new SqlDataAdapter(oSelect);
					oSelAdapt.MissingSchemaAction = MissingSchemaAction.AddWithKey;
					new SqlCommandBuilder(oSelAdapt);
					oTreeNodes = new DataSet();
					oSelAdapt.Fill(oTreeNodes, "tree");
				}
			
				//and finally load the Alternate description list
				sSQLExec="Select * from TreeToClient";
				using (SqlCommand oSelect = new SqlCommand(sSQLExec,oConnection))
				{
					oSelect.CommandType=CommandType.Text;
					SqlDataAdapter oSelAdapt = new SqlDataAdapter(oSelect);
					oSelAdapt.MissingSchemaAction = MissingSchemaAction.AddWithKey;
					new SqlCommandBuilder(oSelAdapt);
					oTreeNodesToClients = new DataSet();
					oSelAdapt.Fill(oTreeNodesToClients, "TreeToClient");
				}
			}
		
			//load clients
			sSQLExec="Select ClientID, ClientName from Clients";
			using (SqlConnection oConnection = _appObject.GetOpenCPConnection())
			{
				using (SqlCommand oSelect = new SqlCommand(sSQLExec,oConnection))
				{
					oSelect.CommandType=CommandType.Text;
					SqlDataAdapter oSelAdapt = new SqlDataAdapter(oSelect);
					oSelAdapt.MissingSchemaAction = MissingSchemaAction.AddWithKey;
					new SqlCommandBuilder(oSelAdapt);
					oClients = new DataSet();
					oSelAdapt.Fill(oClients, "Clients");
				}
			}
            #endregion

            #region Populate Variables

			if(oWSSets != null && oTreeNodes != null && oClients != null && oTreeNodesToClients != null)
			{
				//populate the WSIDs and their descriptions for search and combo box reasons
				if(oWSSets.Tables[0].Rows.Count > 0)
				{
					int iWSID = -1;
					string sWSIDDescription = "";
					foreach(DataRow oRow in oWSSets.Tables[0].Rows)
					{
						// A row that fails, such as a null ID or an ID already in the table, is
						// skipped silently and appears in neither the combo nor the lookups.
						try
						{
							iWSID = (int)oRow["WindowSetID"];
							sWSIDDescription = oRow["Name"].ToString();
							m_oWSIDDescriptions.Add(iWSID,sWSIDDescription);

							// Combo text is "ID - name": window set 12 named Main shows "12 -
							// Main".
							ComboBoxItem oCboItem = new ComboBoxItem(iWSID.ToString()+" - "+sWSIDDescription,sWSIDDescription);
							cboWindowSets.Items.Add(oCboItem);
							// Keyed by the item object itself, so the selected combo item maps
							// straight back to the ID.
							m_oCboToWSIDs.Add(oCboItem,iWSID);
						}
						catch
						{}
					}
				}

				//populate the treenode id and their descriptions for search and combo box reasons
				if(oTreeNodes.Tables[0].Rows.Count > 0)
				{
					int iTreeNodeID = -1;
					string sTreeNodeDescription = "";
					foreach(DataRow oRow in oTreeNodes.Tables[0].Rows)
					{
						try
						{
							iTreeNodeID = (int)oRow["ID"];
							sTreeNodeDescription = oRow["Name"].ToString();
							m_oTreeNodeDescriptions.Add(iTreeNodeID,sTreeNodeDescription);

							ComboBoxItem oCboItem = new ComboBoxItem(iTreeNodeID.ToString()+" - "+sTreeNodeDescription,sTreeNodeDescription);
							cboTreeNode.Items.Add(oCboItem);
							m_oCboToTreeNodes.Add(oCboItem,iTreeNodeID);
						}
						catch
						{}
					}
				}

				//populate the client id and their descriptions for search and combo box reasons
				if(oClients.Tables[0].Rows.Count > 0)
				{
					Guid gClientID = Guid.Empty;
					string sClientDescription = "";
					foreach(DataRow oRow in oClients.Tables[0].Rows)
					{
						try
						{
							// ClientID is parsed from its string form; a value that is not a valid
							// Guid throws and that client is skipped.
							gClientID = new Guid(oRow["ClientID"].ToString());
							sClientDescription = oRow["ClientName"].ToString();
							m_oClients.Add(gClientID,sClientDescription);

							// Client entries show only the name, with no ID prefix.
							ComboBoxItem oCboItem = new ComboBoxItem(sClientDescription,sClientDescription);
							cboClient.Items.Add(oCboItem);
							m_oCboToClients.Add(oCboItem,gClientID);
						}
						catch
						{}
					}
				}
			}

			//finally populate the Alternate description list for editing
			if(oTreeNodesToClients.Tables[0].Rows.Count > 0)
			{
				foreach(DataRow oRow in oTreeNodesToClients.Tables[0].Rows)
				{
					clsAlternateDescriptions oAlternate = new clsAlternateDescriptions();
					try
                    {
                        int iAlternateDescriptionID = (int)oRow["ID"];
                        Guid gClientID = new Guid(oRow["ClientID"].ToString());
                        // -1 marks "no tree node", and the same holds for WSID below;
                        // GenerateListViewItem shows "-" for it and SaveData leaves that column
                        // unset.
                        int iTreeNodeID = -1;
                        if (oRow["TreeID"] != DBNull.Value)
                            iTreeNodeID = (int)oRow["TreeID"];
                        int iWSID = -1;
                        if (oRow["WindowSetID"] != DBNull.Value)
                            iWSID = (int)oRow["WindowSetID"];
                        string sAlternateNodeName = "";
                        if (oRow["AlternateNodeName"] != DBNull.Value)
                            sAlternateNodeName = oRow["AlternateNodeName"].ToString();
                        string sAlternateWSName = "";
                        if (oRow["AlternateWSName"] != DBNull.Value)
                            sAlternateWSName = oRow["AlternateWSName"].ToString();

                        // Keeps the database ID; rows added in the dialog carry -1 instead.
                        oAlternate = new clsAlternateDescriptions(iAlternateDescriptionID, gClientID, iTreeNodeID, iWSID, sAlternateNodeName, sAlternateWSName);
						m_oAlternateDescriptionsList.Add(oAlternate);

						ListViewItem oItem = GenerateListViewItem(oAlternate);
						lvwAlternateDescriptions.Items.Add(oItem);

						string sKey = GenerateKey(oAlternate);
						// A second stored row with the same key makes Add throw; the exception is
						// rethrown with only its message, and rows processed before it stay in the
						// list and view.
						m_oObjectsAlreadyAdded.Add(sKey,oItem);
					}
					catch(Exception oEx)
					{
						throw new Exception(oEx.Message);
					}
				}
			}
            #endregion
		}
		#endregion

		#region AddRow
		/// <summary>
		/// Validates, maps the selected combo items back to IDs, builds a description with ID -1
		/// and adds it to the view, the key table and the save list unless its key already exists.
		/// </summary>
		private void AddRow()
		{
			if(ValidateFields())
			{
				try
				{
					// ValidateFields has required a client selection, so this lookup finds a Guid.
					Guid gClient = (Guid)m_oCboToClients[cboClient.SelectedItem];
					int iTreeID = -1;
					// A cleared combo yields -1, the same "none" marker LoadData uses.
					if(cboTreeNode.SelectedItem != null)
						iTreeID = (int)m_oCboToTreeNodes[cboTreeNode.SelectedItem];
					int iWSID = -1;
					if(cboWindowSets.SelectedItem != null)
						iWSID = (int)m_oCboToWSIDs[cboWindowSets.SelectedItem];
					string sAlternateNodeName = txtAlternateNodeName.Text;
					string sAlternateWSName = txtAlternateWSName.Text;

					clsAlternateDescriptions oAlternate = new clsAlternateDescriptions(-1,gClient,iTreeID,iWSID,sAlternateNodeName,sAlternateWSName);

					string sKey = GenerateKey(oAlternate);
					// Duplicates are judged on type, client and target ID only: the same client
					// and tree node 7 with a different alternate name is still rejected.
					if(m_oObjectsAlreadyAdded[sKey] != null)
					{
						MessageBox.Show("Item already exists.","Please try again.",MessageBoxButtons.OK,MessageBoxIcon.Warning);
						return;
					}
					else
					{
						ListViewItem oItem = GenerateListViewItem(oAlternate);
						m_oObjectsAlreadyAdded.Add(sKey,oItem);
						lvwAlternateDescriptions.Items.Add(oItem);
						m_oAlternateDescriptionsList.Add(oAlternate);
					}
				}
				catch(Exception oEx)
				{
					MessageBox.Show("There was an error adding the alternate description:\n"+oEx.Message+"\nPlease try again.","Add Row Validation",MessageBoxButtons.OK,MessageBoxIcon.Error);	
				}
				finally
				{
					// Runs on every path, including the duplicate return and the error path, so
					// the fields are blank afterwards.
					ClearFields();
				}
			}
		}
		#endregion

		#region ValidateFields
		/// <summary>
		/// When it returns true a client is selected and exactly one of the tree node and window
		/// set combos is selected; it may clear a selection or a name box to reach that.
		/// </summary>
		private bool ValidateFields()
		{
			//client must be specified
			if(cboClient.SelectedIndex == -1)
			{
				MessageBox.Show("You must select a "+m_sClientOverrideString+".","Validate Fields",MessageBoxButtons.OK,MessageBoxIcon.Error);
				return false;
			}
			
			//either a tree node or a window set or both must be specified
			if(cboTreeNode.SelectedIndex == -1 && cboWindowSets.SelectedIndex == -1)
			{
				MessageBox.Show("You must select either a tree node or a windowset.","Validate Fields",MessageBoxButtons.OK,MessageBoxIcon.Error);
				return false;
			}

			//if both are specified one of them cannot have an empty replacement name
			if(cboTreeNode.SelectedIndex != -1 && cboWindowSets.SelectedIndex != -1)
			{
				if(txtAlternateNodeName.Text.Length == 0 && txtAlternateWSName.Text.Length == 0)
				{
					MessageBox.Show("You must enter an alternate name.","Validate Fields",MessageBoxButtons.OK,MessageBoxIcon.Error);
					return false;
				}
				
				//if both are specified at this point, find the empty one and remove it, using the filled in one
				if(txtAlternateNodeName.Text.Length > 0 && txtAlternateWSName.Text.Length == 0)
				{
					cboWindowSets.SelectedIndex = -1;
				}
				else if(txtAlternateNodeName.Text.Length == 0 && txtAlternateWSName.Text.Length > 0)
				{
					cboTreeNode.SelectedIndex = -1;
				}
				else
				{
					// Both names typed: Yes keeps the tree node, No keeps the window set, Cancel
					// returns false with nothing changed.
					DialogResult oResults =MessageBox.Show("You have selected both a Tree Node and a WindowSet, would you like to keep the Tree Node override?\nClick Yes to remove the WindowSet fields, click No to remove the Tree Node fields, click Cancel to cancel validation.","Validate Fields",MessageBoxButtons.YesNoCancel,MessageBoxIcon.Error);
					if(oResults == DialogResult.Yes)
					{
						cboWindowSets.SelectedIndex = -1;
						txtAlternateWSName.Text = "";
					}
					else if(oResults == DialogResult.No)
					{
						cboTreeNode.SelectedIndex = -1;
						txtAlternateNodeName.Text = "";
					}
					else
					{
						return false;
					}
				}
			}
			return true;
		}
		#endregion

		#region ClearFields
		/// <summary>
		/// Also runs after every add attempt; focus returns to the client combo as the first field
		/// to fill.
		/// </summary>
		private void ClearFields()
		{
			cboClient.SelectedIndex = -1;
			cboTreeNode.SelectedIndex = -1;
			cboWindowSets.SelectedIndex = -1;
			txtAlternateNodeName.Text = "";
			txtAlternateWSName.Text = "";
			cboClient.Focus();
		}

		#endregion

		#region GenerateKey
		/// <summary>
		/// Builds the duplicate key as the type's integer value, client Guid and target ID joined
		/// by "|", using TreeID for tree node entries and WSID for window set entries; the Error
		/// type or any other value throws, which AddRow and btnRemove_Click catch and report.
		/// </summary>
		private string GenerateKey(clsAlternateDescriptions AltDesc)
		{
			string sKey="";
			switch(AltDesc.AlternateDescriptionType)
			{
				case AlternateDescriptionType.Error:
					throw new Exception("Invalid Alternate Description Type, please contact your system administrator");
				case AlternateDescriptionType.TreeNode:
					sKey = ((int)AltDesc.AlternateDescriptionType).ToString() + "|" + AltDesc.ClientID.ToString() + "|" + AltDesc.TreeID.ToString();
					break;
				case AlternateDescriptionType.WindowSet:
					sKey = ((int)AltDesc.AlternateDescriptionType).ToString() + "|" + AltDesc.ClientID.ToString() + "|" + AltDesc.WSID.ToString();
					break;
				default:
					throw new Exception("Invalid Alternate Description Type, please contact your system administrator");
			}
			return sKey;
		}
		#endregion

		#region GenerateListViewItem
		/// <summary>
		/// Builds the five columns in the list view's column order: client name, tree node name or
		/// "-", window set name or "-", then the two alternate names; an ID missing from a lookup
		/// yields a null lookup result for that column.
		/// </summary>
		private ListViewItem GenerateListViewItem(clsAlternateDescriptions AltDesc)
		{
			ListViewItem oItem = new ListViewItem((string)m_oClients[AltDesc.ClientID]);
			if(AltDesc.TreeID != -1)
				oItem.SubItems.Add(new ListViewItem.ListViewSubItem(oItem,(string)m_oTreeNodeDescriptions[AltDesc.TreeID]));
			else
				oItem.SubItems.Add(new ListViewItem.ListViewSubItem(oItem,"-"));
			if(AltDesc.WSID != -1)
				oItem.SubItems.Add(new ListViewItem.ListViewSubItem(oItem,(string)m_oWSIDDescriptions[AltDesc.WSID]));
			else
				oItem.SubItems.Add(new ListViewItem.ListViewSubItem(oItem,"-"));
			oItem.SubItems.Add(new ListViewItem.ListViewSubItem(oItem,AltDesc.AlternateNodeName));
			oItem.SubItems.Add(new ListViewItem.ListViewSubItem(oItem,AltDesc.AlternateWSName));
			// The Tag lets btnRemove_Click recover the description object for removal.
			oItem.Tag = AltDesc;

			return oItem;
		}
		#endregion

		#region SaveData
		/// <summary>
		/// Replaces the whole TreeToClient table in one transaction: truncate, fetch the empty
		/// schema, add one row per description, send them with the adapter and commit; it returns
		/// true only after the commit, and any exception shows a message and returns false without
		/// committing.
		/// </summary>
		private bool SaveData()
		{
            if (string.IsNullOrEmpty(_appObject.Config.PPlusConnectionString))
            {
                MessageBox.Show("There is no active connection to the SQL server, if this problem persists, please contact your system administrator.", "Connection Error", MessageBoxButtons.OK, MessageBoxIcon.Error);
                Close();
                return false;
            }
			try
			{
				string sSQLExec = "TRUNCATE TABLE TreeToClient";
                using (SqlConnection oConnection = _appObject.GetOpenBrandPPConnection())
                {
                    // The truncate and the inserts share this transaction, so the emptied table is
                    // only committed together with the new rows.
                    SqlTransaction oTransaction = oConnection.BeginTransaction();
                    using (SqlCommand oTruncate = new SqlCommand(sSQLExec, oConnection))
                    {
                        oTruncate.Transaction = oTransaction;
                        oTruncate.CommandType = CommandType.Text;
                        oTruncate.ExecuteNonQuery();
                    }

                    // "where 1=0" returns no rows but gives the adapter the table's columns, so
                    // NewRow has every TreeToClient column to fill.
                    sSQLExec = "Select * from TreeToClient where 1=0";
                    using(SqlCommand oSelect = new SqlCommand(sSQLExec, oConnection))
                    {
                        // The select must join the pending transaction, as SqlCommand will not run
                        // on a connection with an open transaction otherwise; the command builder
                        // derives the insert command from this select.
                        oSelect.Transaction = oTransaction;
                        oSelect.CommandType = CommandType.Text;
                        SqlDataAdapter oSelAdapt = new SqlDataAdapter(oSelect);
                        oSelAdapt.MissingSchemaAction = MissingSchemaAction.AddWithKey;
                        new SqlCommandBuilder(oSelAdapt);
                        DataSet oTreeToClients = new DataSet();
                        oSelAdapt.Fill(oTreeToClients, "TreeToClient");

                        if (oTreeToClients.Tables[0] != null)
                        {
                            foreach (clsAlternateDescriptions oAlternateDescription in m_oAlternateDescriptionsList)
                            {
                                DataRow oRow = oTreeToClients.Tables[0].NewRow();
                                oRow["ClientID"] = oAlternateDescription.ClientID;
                                // Only one target pair is written per row: a set TreeID wins, and
                                // the window set columns are written only when there is no tree
                                // node.
                                if (oAlternateDescription.TreeID != -1)
                                {
                                    oRow["TreeID"] = oAlternateDescription.TreeID;
                                    oRow["AlternateNodeName"] = oAlternateDescription.AlternateNodeName;
                                }
                                else if (oAlternateDescription.WSID != -1)
                                {
                                    oRow["WindowSetID"] = oAlternateDescription.WSID;
                                    oRow["AlternateWSName"] = oAlternateDescription.AlternateWSName;
                                }

                                oTreeToClients.Tables[0].Rows.Add(oRow);
                            }
                            // Update sends every added row as an insert; the commit follows only
                            // if all of them succeed.
                            oSelAdapt.Update(oTreeToClients, "TreeToClient");
                            oTransaction.Commit();

                            return true;
                        }
                        else
                            return false;
                    }
                }
			}
			catch(Exception oEx)
			{
				MessageBox.Show("There was an error saving data:\n"+oEx.Message+"\nIf the problem persists please contact your system administrator.","Save Data",MessageBoxButtons.OK,MessageBoxIcon.Error);
				return false;
			}
		}
		#endregion			
		#endregion

        #region Dispose
		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			// Managed components are released only on an explicit dispose, not from a finalizer.
			if( disposing )
			{
				if(components != null)
				{
					components.Dispose();
				}
			}
			base.Dispose( disposing );
		}
		#endregion

		#region Windows Form Designer generated code
		
        #region InitializeComponent
		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(frmAlternateDescriptions));
			this.pnlAddFields = new System.Windows.Forms.Panel();
			this.btnClear = new System.Windows.Forms.Button();
			this.btnAdd = new System.Windows.Forms.Button();
			this.txtAlternateWSName = new System.Windows.Forms.TextBox();
			this.lblAlternateWSName = new System.Windows.Forms.Label();
			this.txtAlternateNodeName = new System.Windows.Forms.TextBox();
			this.lblAlternateNodeName = new System.Windows.Forms.Label();
			this.cboWindowSets = new System.Windows.Forms.ComboBox();
			this.lblWindowSets = new System.Windows.Forms.Label();
			this.cboTreeNode = new System.Windows.Forms.ComboBox();
			this.lblTreeNode = new System.Windows.Forms.Label();
			this.cboClient = new System.Windows.Forms.ComboBox();
			this.lblClient = new System.Windows.Forms.Label();
			this.pnlInstructions = new System.Windows.Forms.Panel();
			this.picInformation = new System.Windows.Forms.PictureBox();
			this.lblInformation = new System.Windows.Forms.Label();
			this.pnlListView = new System.Windows.Forms.Panel();
			this.lvwAlternateDescriptions = new System.Windows.Forms.ListView();
			this.colClient = new System.Windows.Forms.ColumnHeader();
			this.colTreeNode = new System.Windows.Forms.ColumnHeader();
			this.colWindowSet = new System.Windows.Forms.ColumnHeader();
			this.colAlternateNodeName = new System.Windows.Forms.ColumnHeader();
			this.colAlternateWindowSetName = new System.Windows.Forms.ColumnHeader();
			this.pnlBottomButtons = new System.Windows.Forms.Panel();
			this.btnAccept = new System.Windows.Forms.Button();
			this.btnCancel = new System.Windows.Forms.Button();
			this.btnRemove = new System.Windows.Forms.Button();
			this.pnlAddFields.SuspendLayout();
			this.pnlInstructions.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)(this.picInformation)).BeginInit();
			this.pnlListView.SuspendLayout();
			this.pnlBottomButtons.SuspendLayout();
			this.SuspendLayout();
			// 
			// pnlAddFields
			// 
			resources.ApplyResources(this.pnlAddFields, "pnlAddFields");
			this.pnlAddFields.Controls.Add(this.btnClear);
			this.pnlAddFields.Controls.Add(this.btnAdd);
			this.pnlAddFields.Controls.Add(this.txtAlternateWSName);
			this.pnlAddFields.Controls.Add(this.lblAlternateWSName);
			this.pnlAddFields.Controls.Add(this.txtAlternateNodeName);
			this.pnlAddFields.Controls.Add(this.lblAlternateNodeName);
			this.pnlAddFields.Controls.Add(this.cboWindowSets);
			this.pnlAddFields.Controls.Add(this.lblWindowSets);
			this.pnlAddFields.Controls.Add(this.cboTreeNode);
			this.pnlAddFields.Controls.Add(this.lblTreeNode);
			this.pnlAddFields.Controls.Add(this.cboClient);
			this.pnlAddFields.Controls.Add(this.lblClient);
			this.pnlAddFields.Name = "pnlAddFields";
			// 
			// btnClear
			// 
			resources.ApplyResources(this.btnClear, "btnClear");
			this.btnClear.Name = "btnClear";
			this.btnClear.UseVisualStyleBackColor = true;
			this.btnClear.Click += new System.EventHandler(this.btnClear_Click);
			// 
			// btnAdd
			// 
			resources.ApplyResources(this.btnAdd, "btnAdd");
			this.btnAdd.Name = "btnAdd";
			this.btnAdd.UseVisualStyleBackColor = true;
			this.btnAdd.Click += new System.EventHandler(this.btnAdd_Click);
			// 
			// txtAlternateWSName
			// 
			resources.ApplyResources(this.txtAlternateWSName, "txtAlternateWSName");
			this.txtAlternateWSName.Name = "txtAlternateWSName";
			// 
			// lblAlternateWSName
			// 
			resources.ApplyResources(this.lblAlternateWSName, "lblAlternateWSName");
			this.lblAlternateWSName.Name = "lblAlternateWSName";
			// 
			// txtAlternateNodeName
			// 
			resources.ApplyResources(this.txtAlternateNodeName, "txtAlternateNodeName");
			this.txtAlternateNodeName.Name = "txtAlternateNodeName";
			// 
			// lblAlternateNodeName
			// 
			resources.ApplyResources(this.lblAlternateNodeName, "lblAlternateNodeName");
			this.lblAlternateNodeName.Name = "lblAlternateNodeName";
			// 
			// cboWindowSets
			// 
			this.cboWindowSets.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.cboWindowSets.FormattingEnabled = true;
			resources.ApplyResources(this.cboWindowSets, "cboWindowSets");
			this.cboWindowSets.Name = "cboWindowSets";
			// 
			// lblWindowSets
			// 
			resources.ApplyResources(this.lblWindowSets, "lblWindowSets");
			this.lblWindowSets.Name = "lblWindowSets";
			// 
			// cboTreeNode
			// 
			this.cboTreeNode.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.cboTreeNode.FormattingEnabled = true;
			resources.ApplyResources(this.cboTreeNode, "cboTreeNode");
			this.cboTreeNode.Name = "cboTreeNode";
			// 
			// lblTreeNode
			// 
			resources.ApplyResources(this.lblTreeNode, "lblTreeNode");
			this.lblTreeNode.Name = "lblTreeNode";
			// 
			// cboClient
			// 
			this.cboClient.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.cboClient.FormattingEnabled = true;
			resources.ApplyResources(this.cboClient, "cboClient");
			this.cboClient.Name = "cboClient";
			// 
			// lblClient
			// 
			resources.ApplyResources(this.lblClient, "lblClient");
			this.lblClient.Name = "lblClient";
			// 
			// pnlInstructions
			// 
			resources.ApplyResources(this.pnlInstructions, "pnlInstructions");
			this.pnlInstructions.Controls.Add(this.picInformation);
			this.pnlInstructions.Controls.Add(this.lblInformation);
			this.pnlInstructions.Name = "pnlInstructions";
			// 
			// picInformation
			// 
			resources.ApplyResources(this.picInformation, "picInformation");
			this.picInformation.Name = "picInformation";
			this.picInformation.TabStop = false;
			// 
			// lblInformation
			// 
			this.lblInformation.BackColor = System.Drawing.Color.LightYellow;
			this.lblInformation.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
			resources.ApplyResources(this.lblInformation, "lblInformation");
			this.lblInformation.Name = "lblInformation";
			// 
			// pnlListView
			// 
			this.pnlListView.Controls.Add(this.lvwAlternateDescriptions);
			resources.ApplyResources(this.pnlListView, "pnlListView");
			this.pnlListView.Name = "pnlListView";
			// 
			// lvwAlternateDescriptions
			// 
			this.lvwAlternateDescriptions.Columns.AddRange(new System.Windows.Forms.ColumnHeader[] {
            this.colClient,
            this.colTreeNode,
            this.colWindowSet,
            this.colAlternateNodeName,
            this.colAlternateWindowSetName});
			resources.ApplyResources(this.lvwAlternateDescriptions, "lvwAlternateDescriptions");
			this.lvwAlternateDescriptions.Name = "lvwAlternateDescriptions";
			this.lvwAlternateDescriptions.UseCompatibleStateImageBehavior = false;
			this.lvwAlternateDescriptions.View = System.Windows.Forms.View.Details;
			// 
			// colClient
			// 
			resources.ApplyResources(this.colClient, "colClient");
			// 
			// colTreeNode
			// 
			resources.ApplyResources(this.colTreeNode, "colTreeNode");
			// 
			// colWindowSet
			// 
			resources.ApplyResources(this.colWindowSet, "colWindowSet");
			// 
			// colAlternateNodeName
			// 
			resources.ApplyResources(this.colAlternateNodeName, "colAlternateNodeName");
			// 
			// colAlternateWindowSetName
			// 
			resources.ApplyResources(this.colAlternateWindowSetName, "colAlternateWindowSetName");
			// 
			// pnlBottomButtons
			// 
			resources.ApplyResources(this.pnlBottomButtons, "pnlBottomButtons");
			this.pnlBottomButtons.Controls.Add(this.btnAccept);
			this.pnlBottomButtons.Controls.Add(this.btnCancel);
			this.pnlBottomButtons.Controls.Add(this.btnRemove);
			this.pnlBottomButtons.Name = "pnlBottomButtons";
			// 
			// btnAccept
			// 
			resources.ApplyResources(this.btnAccept, "btnAccept");
			this.btnAccept.Name = "btnAccept";
			this.btnAccept.UseVisualStyleBackColor = true;
			this.btnAccept.Click += new System.EventHandler(this.btnAccept_Click);
			// 
			// btnCancel
			// 
			resources.ApplyResources(this.btnCancel, "btnCancel");
			this.btnCancel.Name = "btnCancel";
			this.btnCancel.UseVisualStyleBackColor = true;
			this.btnCancel.Click += new System.EventHandler(this.btnCancel_Click);
			// 
			// btnRemove
			// 
			resources.ApplyResources(this.btnRemove, "btnRemove");
			this.btnRemove.Name = "btnRemove";
			this.btnRemove.UseVisualStyleBackColor = true;
			this.btnRemove.Click += new System.EventHandler(this.btnRemove_Click);
			// 
			// frmAlternateDescriptions
			// 
			resources.ApplyResources(this, "$this");
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
			this.Controls.Add(this.pnlBottomButtons);
			this.Controls.Add(this.pnlListView);
			this.Controls.Add(this.pnlInstructions);
			this.Controls.Add(this.pnlAddFields);
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle;
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.Name = "frmAlternateDescriptions";
			this.pnlAddFields.ResumeLayout(false);
			this.pnlAddFields.PerformLayout();
			this.pnlInstructions.ResumeLayout(false);
			this.pnlInstructions.PerformLayout();
			((System.ComponentModel.ISupportInitialize)(this.picInformation)).EndInit();
			this.pnlListView.ResumeLayout(false);
			this.pnlBottomButtons.ResumeLayout(false);
			this.ResumeLayout(false);
			this.PerformLayout();

		}
		#endregion
		#endregion

        #region UI designer variables
		private System.Windows.Forms.Panel pnlAddFields;

		private System.Windows.Forms.TextBox txtAlternateWSName;
		private System.Windows.Forms.Label lblAlternateWSName;
		private System.Windows.Forms.TextBox txtAlternateNodeName;
		private System.Windows.Forms.Label lblAlternateNodeName;
		private System.Windows.Forms.ComboBox cboWindowSets;
		private System.Windows.Forms.Label lblWindowSets;
		private System.Windows.Forms.ComboBox cboTreeNode;
		private System.Windows.Forms.Label lblTreeNode;
		private System.Windows.Forms.ComboBox cboClient;
		private System.Windows.Forms.Label lblClient;
		private System.Windows.Forms.Button btnClear;
		private System.Windows.Forms.Button btnAdd;
		private System.Windows.Forms.Panel pnlInstructions;
		private System.Windows.Forms.PictureBox picInformation;
		private System.Windows.Forms.Label lblInformation;
		private System.Windows.Forms.Panel pnlListView;
		private System.Windows.Forms.Panel pnlBottomButtons;
		private System.Windows.Forms.Button btnRemove;

		private System.Windows.Forms.ListView lvwAlternateDescriptions;
		private System.Windows.Forms.Button btnAccept;
		private System.Windows.Forms.Button btnCancel;
		private System.Windows.Forms.ColumnHeader colClient;
		private System.Windows.Forms.ColumnHeader colTreeNode;
		private System.Windows.Forms.ColumnHeader colWindowSet;
		private System.Windows.Forms.ColumnHeader colAlternateNodeName;
		private System.Windows.Forms.ColumnHeader colAlternateWindowSetName;
		/// <summary>
		/// Container for designer components; Dispose releases it when it is not null.
		/// </summary>
		private IContainer components;
		#endregion
	}
}
