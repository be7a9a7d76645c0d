/*
 * Edits the links from window sets to windows. Initialize loads windows, window sets and saved
 * links into hashtables, two combos and a list view. Links can be added by picking from the combos
 * or by typing ids, and both paths go through AddItem, while removal goes through btnRemove_Click.
 * SaveData runs in one transaction: it deletes every row in WindowsToWindowSets, then inserts one
 * row for each list entry. If the save fails, Accept and Cancel ask whether to close without
 * saving.
 */
using System;
using System.Collections;
using System.Drawing;
using System.Windows.Forms;
using System.Data;
using System.Data.SqlClient;

namespace WeltaRiaEditor
{
	/// <summary>
	/// Edits WindowsToWindowSets. Links are keyed by WSID, so each window set links to at most one
	/// window. Edits stay in memory until saved, and a save rewrites the whole table.
	/// </summary>
	public class frmWindowsToWindowSets : System.Windows.Forms.Form
	{
		private System.Windows.Forms.Button btnCancel;
		private System.Windows.Forms.Button btnAccept;
		private System.Windows.Forms.Label lblWindowSet;
		private System.Windows.Forms.ComboBox cboWindowSets;
		private System.Windows.Forms.ComboBox cboWindows;
		private System.Windows.Forms.Label lblWindows;
		private System.Windows.Forms.Button btnAddCombo;
		private System.Windows.Forms.ListView lvwWSIDsToWIDs;
		private System.Windows.Forms.ColumnHeader colWSID;
		private System.Windows.Forms.ColumnHeader colWID;
		private System.Windows.Forms.Button btnRemove;
		private System.Windows.Forms.Label lblOr;
		private System.Windows.Forms.TextBox txtWindowSet;
		private System.Windows.Forms.Label label1;
		private System.Windows.Forms.TextBox txtWindow;
		private System.Windows.Forms.Button btnAddText;
		/// <summary>
		/// Add, replace and remove set this flag. When it is false, SaveData returns true without
		/// opening a connection, so Accept just closes the form.
		/// </summary>
		private bool m_isDirty;
		/// <summary>
		/// Each load or save opens its own connection from this object and disposes it before
		/// returning.
		/// </summary>
		private EditorAppObject _appObject;
		/// <summary>
		/// This table, its reverse and m_oWSIDToWIDLinks must hold the same WSIDs, so add and
		/// remove change all three.
		/// </summary>
		private System.Collections.Hashtable m_oWSIDToWIDTable;
		/// <summary>
		/// Maps a list row object back to its WSID. Removal uses it to find which links the
		/// selected rows stand for, and SaveData walks its keys.
		/// </summary>
		private System.Collections.Hashtable m_oWSIDToWIDTableReverse;
		/// <summary>
		/// Holds the WID for each WSID, which is the value that gets saved. Replacing a link
		/// changes only this entry and the row's window column.
		/// </summary>
		private System.Collections.Hashtable m_oWSIDToWIDLinks;
		/// <summary>
		/// Id-to-name maps. Typed ids are checked against them as the ids that exist.
		/// </summary>
		private System.Collections.Hashtable m_oWSIDDescriptions;
		private System.Collections.Hashtable m_oWIDDescriptions;
		/// <summary>
		/// Combo item objects map to their ids by reference, so the add handler can get the id
		/// without parsing the item text.
		/// </summary>
		private System.Collections.Hashtable m_oCboToWIDs;
		private System.Collections.Hashtable m_oCboToWSIDs;
		private System.Windows.Forms.Label lblInformation;
		private System.Windows.Forms.PictureBox picInformation;
		/// <summary>
		/// Required designer variable.
		/// </summary>
		private System.ComponentModel.IContainer components;

		/// <summary>
		/// Initialize must be called before the form is shown, because it creates the hashtables
		/// every handler uses.
		/// </summary>
		public frmWindowsToWindowSets()
		{
			//
			// Required for Windows Form Designer support
			//
			InitializeComponent();
			// Loading does not set the flag, so a form that was only opened closes without a save
			// prompt.
			m_isDirty = false;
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
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(frmWindowsToWindowSets));
            this.btnCancel = new System.Windows.Forms.Button();
            this.btnAccept = new System.Windows.Forms.Button();
            this.lblWindowSet = new System.Windows.Forms.Label();
            this.cboWindowSets = new System.Windows.Forms.ComboBox();
            this.cboWindows = new System.Windows.Forms.ComboBox();
            this.lblWindows = new System.Windows.Forms.Label();
            this.btnAddCombo = new System.Windows.Forms.Button();
            this.lvwWSIDsToWIDs = new System.Windows.Forms.ListView();
            this.colWSID = new System.Windows.Forms.ColumnHeader();
            this.colWID = new System.Windows.Forms.ColumnHeader();
            this.btnRemove = new System.Windows.Forms.Button();
            this.lblOr = new System.Windows.Forms.Label();
            this.txtWindowSet = new System.Windows.Forms.TextBox();
            this.label1 = new System.Windows.Forms.Label();
            this.txtWindow = new System.Windows.Forms.TextBox();
            this.btnAddText = new System.Windows.Forms.Button();
            this.lblInformation = new System.Windows.Forms.Label();
            this.picInformation = new System.Windows.Forms.PictureBox();
            ((System.ComponentModel.ISupportInitialize)(this.picInformation)).BeginInit();
            this.SuspendLayout();
            // 
            // btnCancel
            // 
            resources.ApplyResources(this.btnCancel, "btnCancel");
            this.btnCancel.Name = "btnCancel";
            this.btnCancel.UseVisualStyleBackColor = true;
            this.btnCancel.Click += new System.EventHandler(this.btnCancel_Click);
            // 
            // btnAccept
            // 
            resources.ApplyResources(this.btnAccept, "btnAccept");
            this.btnAccept.Name = "btnAccept";
            this.btnAccept.UseVisualStyleBackColor = true;
            this.btnAccept.Click += new System.EventHandler(this.btnAccept_Click);
            // 
            // lblWindowSet
            // 
            resources.ApplyResources(this.lblWindowSet, "lblWindowSet");
            this.lblWindowSet.Name = "lblWindowSet";
            // 
            // cboWindowSets
            // 
            this.cboWindowSets.FormattingEnabled = true;
            resources.ApplyResources(this.cboWindowSets, "cboWindowSets");
            this.cboWindowSets.Name = "cboWindowSets";
            this.cboWindowSets.SelectedIndexChanged += new System.EventHandler(this.ComboBoxChanged);
            // 
            // cboWindows
            // 
            this.cboWindows.FormattingEnabled = true;
            resources.ApplyResources(this.cboWindows, "cboWindows");
            this.cboWindows.Name = "cboWindows";
            this.cboWindows.SelectedIndexChanged += new System.EventHandler(this.ComboBoxChanged);
            // 
            // lblWindows
            // 
            resources.ApplyResources(this.lblWindows, "lblWindows");
            this.lblWindows.Name = "lblWindows";
            // 
            // btnAddCombo
            // 
            resources.ApplyResources(this.btnAddCombo, "btnAddCombo");
            this.btnAddCombo.Name = "btnAddCombo";
            this.btnAddCombo.UseVisualStyleBackColor = true;
            this.btnAddCombo.Click += new System.EventHandler(this.btnAddCombo_Click);
            // 
            // lvwWSIDsToWIDs
            // 
            this.lvwWSIDsToWIDs.Columns.AddRange(new System.Windows.Forms.ColumnHeader[] {
            this.colWSID,
            this.colWID});
            resources.ApplyResources(this.lvwWSIDsToWIDs, "lvwWSIDsToWIDs");
            this.lvwWSIDsToWIDs.Name = "lvwWSIDsToWIDs";
            this.lvwWSIDsToWIDs.Sorting = System.Windows.Forms.SortOrder.Ascending;
            this.lvwWSIDsToWIDs.UseCompatibleStateImageBehavior = false;
            this.lvwWSIDsToWIDs.View = System.Windows.Forms.View.Details;
            // 
            // colWSID
            // 
            resources.ApplyResources(this.colWSID, "colWSID");
            // 
            // colWID
            // 
            resources.ApplyResources(this.colWID, "colWID");
            // 
            // btnRemove
            // 
            resources.ApplyResources(this.btnRemove, "btnRemove");
            this.btnRemove.Name = "btnRemove";
            this.btnRemove.UseVisualStyleBackColor = true;
            this.btnRemove.Click += new System.EventHandler(this.btnRemove_Click);
            // 
            // lblOr
            // 
            resources.ApplyResources(this.lblOr, "lblOr");
            this.lblOr.Name = "lblOr";
            // 
            // txtWindowSet
            // 
            resources.ApplyResources(this.txtWindowSet, "txtWindowSet");
            this.txtWindowSet.Name = "txtWindowSet";
            this.txtWindowSet.TextChanged += new System.EventHandler(this.TextBoxChanged);
            // 
            // label1
            // 
            resources.ApplyResources(this.label1, "label1");
            this.label1.Name = "label1";
            // 
            // txtWindow
            // 
            resources.ApplyResources(this.txtWindow, "txtWindow");
            this.txtWindow.Name = "txtWindow";
            this.txtWindow.TextChanged += new System.EventHandler(this.TextBoxChanged);
            // 
            // btnAddText
            // 
            resources.ApplyResources(this.btnAddText, "btnAddText");
            this.btnAddText.Name = "btnAddText";
            this.btnAddText.UseVisualStyleBackColor = true;
            this.btnAddText.Click += new System.EventHandler(this.btnAddText_Click);
            // 
            // lblInformation
            // 
            this.lblInformation.BackColor = System.Drawing.Color.LightYellow;
            this.lblInformation.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            resources.ApplyResources(this.lblInformation, "lblInformation");
            this.lblInformation.Name = "lblInformation";
            // 
            // picInformation
            // 
            resources.ApplyResources(this.picInformation, "picInformation");
            this.picInformation.Name = "picInformation";
            this.picInformation.TabStop = false;
            // 
            // frmWindowsToWindowSets
            // 
            resources.ApplyResources(this, "$this");
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.picInformation);
            this.Controls.Add(this.lblInformation);
            this.Controls.Add(this.btnAddText);
            this.Controls.Add(this.txtWindow);
            this.Controls.Add(this.label1);
            this.Controls.Add(this.txtWindowSet);
            this.Controls.Add(this.lblOr);
            this.Controls.Add(this.btnRemove);
            this.Controls.Add(this.lvwWSIDsToWIDs);
            this.Controls.Add(this.btnAddCombo);
            this.Controls.Add(this.cboWindows);
            this.Controls.Add(this.lblWindows);
            this.Controls.Add(this.cboWindowSets);
            this.Controls.Add(this.lblWindowSet);
            this.Controls.Add(this.btnAccept);
            this.Controls.Add(this.btnCancel);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle;
            this.Name = "frmWindowsToWindowSets";
            this.ShowInTaskbar = false;
            ((System.ComponentModel.ISupportInitialize)(this.picInformation)).EndInit();
            this.ResumeLayout(false);
            this.PerformLayout();
		}
		#endregion

		#region Initialization
		public void Initialize(EditorAppObject AO)
		{
			_appObject = AO;
			if(AO.AppIcon != null)
			{
				this.Icon = AO.AppIcon;
			}
			
			// The tables must exist before LoadData fills them and before any handler reads them.
			m_oWSIDToWIDTable = new Hashtable();
			m_oWSIDToWIDTableReverse = new Hashtable();
			m_oWSIDToWIDLinks = new Hashtable();
			m_oWSIDDescriptions = new Hashtable();
			m_oWIDDescriptions = new Hashtable();
			m_oCboToWIDs = new Hashtable();
			m_oCboToWSIDs = new Hashtable();

			LoadData();

		}
		#endregion

		#region Data Loading
		private void LoadData()
		{
			// The three queries share one connection. Each result is fully buffered in its own
			// DataSet, so no reader stays open between the queries.
			string SQLCMD = "Select WindowID, Name from Windows";
			DataSet wids, wsids, m_ds;
	
			using (SqlConnection pplusConn = _appObject.GetOpenBrandPPConnection())
			{
				using (SqlCommand sqlCmd = new SqlCommand(SQLCMD,pplusConn))
				{
					sqlCmd.CommandType = System.Data.CommandType.Text;
					SqlDataAdapter da = new SqlDataAdapter(sqlCmd);
					// AddWithKey also loads the primary-key schema into each table.
					da.MissingSchemaAction = System.Data.MissingSchemaAction.AddWithKey;
					SqlCommandBuilder cb = new SqlCommandBuilder(da);
					wids = new DataSet();
					da.Fill(wids, "Windows");
				}

				SQLCMD = "Select WindowSetID, NAME from WindowSets";
				using (SqlCommand sqlCmd = new SqlCommand(SQLCMD, pplusConn))
				{
					sqlCmd.CommandType = System.Data.CommandType.Text;
					SqlDataAdapter da = new SqlDataAdapter(sqlCmd);
					da.MissingSchemaAction = System.Data.MissingSchemaAction.AddWithKey;
					SqlCommandBuilder cb = new SqlCommandBuilder(da);
					wsids = new DataSet();
					da.Fill(wsids, "WindowSets");
				}
			
			
				SQLCMD = "Select WSID, WID from WindowsToWindowSets";
				using (SqlCommand sqlCmd = new SqlCommand(SQLCMD, pplusConn))
				{
					sqlCmd.CommandType = System.Data.CommandType.Text;
					SqlDataAdapter da = new SqlDataAdapter(sqlCmd);
					da.MissingSchemaAction = System.Data.MissingSchemaAction.AddWithKey;
					m_ds = new DataSet();
					da.Fill(m_ds, "WindowsToWindowSets");
				}
			}


			if(wsids != null && wids != null)
			{
				// If either windows or window sets are empty, nothing is loaded, not even existing
				// links, and the form still opens.
				if(wids.Tables[0].Rows.Count > 0 && wsids.Tables[0].Rows.Count > 0)
				{
					// These are reused for every row. A row that throws partway is simply skipped.
					int wid = -1, wsid = -1;
					string desc = "";

					foreach(DataRow dr in wids.Tables[0].Rows)
					{
						try
						{
							wid = (int)dr["WindowID"];
							desc = dr["Name"].ToString();
							// Hashtable.Add throws on a repeated id. The catch then skips the row,
							// as it does a WindowID that is not an int.
							m_oWIDDescriptions.Add(wid, desc);
							// The combo shows id and name, for example "12 - North" when wid is 12
							// and desc is "North".
							ComboBoxItem newItem = new ComboBoxItem(wid.ToString() + " - " + desc, desc);
							this.cboWindows.Items.Add(newItem);
							m_oCboToWIDs.Add(newItem, wid); 
						}
						catch{}
					}

					foreach(DataRow dr in wsids.Tables[0].Rows)
					{
						try
						{
							wsid = (int)dr["WindowSetID"];
							desc = dr["NAME"].ToString();
							m_oWSIDDescriptions.Add(wsid, desc);
							ComboBoxItem newItem = new ComboBoxItem(wsid.ToString() + " - " + desc, desc);
							this.cboWindowSets.Items.Add(newItem);
							m_oCboToWSIDs.Add(newItem, wsid); 
						}
						catch{}
					}
					
					// A WID or WSID column that is null or not an int makes the cast throw, and
					// the catch skips that link row.
					int WSID = -1, WID = -1;
					foreach(DataRow dr in m_ds.Tables[0].Rows)
					{
						try
						{
							WSID = (int)dr["WSID"];
							WID = (int)dr["WID"];
							//store in the hashtable

							m_oWSIDToWIDLinks.Add(WSID, WID);

							// An id with no loaded name reads as, for example, "7 - ", because the
							// lookup returns null.
							ListViewItem lvi = new ListViewItem(WSID.ToString() + " - " + m_oWSIDDescriptions[WSID]);
							lvi.SubItems.Add(WID.ToString() + " - " + m_oWIDDescriptions[WID]);

							m_oWSIDToWIDTable.Add(WSID, lvi);
							m_oWSIDToWIDTableReverse.Add(lvi, WSID);

							// The list sorts by text, so "10 - A" comes before "9 - B".
							this.lvwWSIDsToWIDs.Items.Add(lvi);
						}
						catch{}
					}
				}
				else
				{ 
					MessageBox.Show("There was no information to load.  Please enter window and windowset information before opening this form.", "Loading Data", MessageBoxButtons.OK, MessageBoxIcon.Error);
				}
			}
		}

		/// <summary>
		/// Returns true when there is nothing to save or the commit succeeds. On any exception it
		/// returns false, and disposing the uncommitted transaction rolls back the delete.
		/// </summary>
		private bool SaveData()
		{
			if(!m_isDirty)
				return true;

			//we are going to delete and then save back
			string SQLCMD = "delete from WindowsToWindowSets";
			// The delete runs even when no links remain to insert, which is how removing every
			// link gets saved.
			try
			{
			using (SqlConnection pplusConn = _appObject.GetOpenBrandPPConnection())
			using (SqlTransaction trans = pplusConn.BeginTransaction())
			{
				// The command must be given the transaction, because SqlClient refuses to run a
				// command on a connection that has a pending transaction unless the command is
				// enlisted in it.
				using (SqlCommand sqlCmd = new SqlCommand(SQLCMD, pplusConn, trans))
				{
					sqlCmd.CommandType = System.Data.CommandType.Text;
					sqlCmd.ExecuteNonQuery();
				}

				// No rows come back, only the schema the command builder needs for its INSERT.
				SQLCMD = "Select * from WindowsToWindowSets where 1=0";
				using (SqlCommand sqlCmd = new SqlCommand(SQLCMD, pplusConn, trans))
				{
					sqlCmd.CommandType = System.Data.CommandType.Text;
					SqlDataAdapter da = new SqlDataAdapter(sqlCmd);
					da.MissingSchemaAction = System.Data.MissingSchemaAction.AddWithKey;
					SqlCommandBuilder cb = new SqlCommandBuilder(da);
					DataSet ds = new DataSet();
					da.Fill(ds, "WindowsToWindowSets");

					// This stays false when no link survives. In that case Update is skipped, but
					// the delete is still committed.
					bool isReallyDirty = false; //for job #174, only save if needed

					// There is one key per list row, so each shown link yields one row. -1 marks a
					// failed lookup, and that row is skipped.
					foreach(Object o in m_oWSIDToWIDTableReverse.Keys)
					{
						int WSID = -1, WID = -1;
						try
						{
							// If the WSID has no link, the lookup returns null and the int cast
							// throws. The catch then leaves WID at -1.
							WSID = (int)m_oWSIDToWIDTableReverse[o];
							WID = (int)m_oWSIDToWIDLinks[WSID];
						}
						catch{}

						if(WSID != -1 && WID != -1)
						{
							try
							{
								DataRow dr = ds.Tables[0].NewRow();
								dr["WSID"] = WSID;
								dr["WID"] = WID;
								ds.Tables[0].Rows.Add(dr);
								isReallyDirty = true;
							}
							catch{}
						}
					}

					if(isReallyDirty)
					{
						// The builder makes an INSERT for each added row. It runs inside the
						// transaction because the select command carries it.
						da.Update(ds, "WindowsToWindowSets");
					}
				}
				// Commit comes only after all inserts. Any exception before this point jumps to
				// the catch, so no partial save is committed.
				trans.Commit();
			}
			}
			catch
			{
				return false;
			}
			return true;
		}
		#endregion

		#region Helper Methods
		/// <summary>
		/// -1 for either id means none was chosen. Both ids must have names loaded, since ToString
		/// on a missing name throws. Only an add or replace sets m_isDirty.
		/// </summary>
		private bool AddItem(int WSID, int WID)
		{
			if(WSID != -1 && WID != -1)
			{
				// The Hashtable indexer returns null for a missing key, so a non-null value means
				// this window set already has a window.
				if(m_oWSIDToWIDLinks[WSID] != null)
				{
					if(MessageBox.Show("There is already a window assigned to this windowset, would you like to replace it?", "WindowSet to Window", MessageBoxButtons.YesNo, MessageBoxIcon.Question) == DialogResult.Yes)
					{
						// Replacing keeps the existing list row and rewrites only its window
						// column.
						m_oWSIDToWIDLinks.Remove(WSID);
						// The entry is removed first because Hashtable.Add throws if the key
						// already exists.
						m_oWSIDToWIDLinks.Add(WSID, WID);
						((ListViewItem)m_oWSIDToWIDTable[WSID]).SubItems[1].Text = WID.ToString() + " - " +m_oWIDDescriptions[WID].ToString();

					}
					else
						return false;
				}
				else
				{
					this.m_oWSIDToWIDLinks.Add(WSID, WID);
					// The list row and both map entries are created together, so removal and save
					// can find this link later.
					ListViewItem lvi = new ListViewItem(WSID.ToString() + " - " + m_oWSIDDescriptions[WSID].ToString());
					lvi.SubItems.Add(WID.ToString() + " - " + m_oWIDDescriptions[WID].ToString());
					this.lvwWSIDsToWIDs.Items.Add(lvi);
					this.m_oWSIDToWIDTable.Add(WSID, lvi);
					this.m_oWSIDToWIDTableReverse.Add(lvi, WSID);
				}
			}
			else
				return false;

			// Reached only after a new link is added or the user agrees to replace one. Declining
			// returns false earlier and leaves the flag unchanged.
			this.m_isDirty = true;
			return true;
		}
		#endregion

		#region Events
		private void btnCancel_Click(object sender, System.EventArgs e)
		{
			// When nothing has changed, the form closes with no prompt.
			if(this.m_isDirty)
			{
				// Answering No leaves the form open with the edits kept.
				if(MessageBox.Show("There is unsaved data on the form, would you like to save before closing the form?", "Unsaved Data", MessageBoxButtons.YesNo, MessageBoxIcon.Warning) == DialogResult.Yes)
				{
					if(this.SaveData())
					{
						// The form closes only when the save succeeds or the user agrees to drop
						// the edits.
						this.Close();
					}
					else
					{
						if(MessageBox.Show("There were errors saving data, do you wish to continue without saving?", "Save Data", MessageBoxButtons.YesNo, MessageBoxIcon.Error) == DialogResult.Yes)
							this.Close();
					}
				}
			}
			else
				this.Close();
		}

		private void btnAccept_Click(object sender, System.EventArgs e)
		{
			// Save is attempted even when nothing changed; in that case SaveData returns true at
			// once.
			if(this.SaveData())
			{
				this.Close();
			}
			else
			{
				if(MessageBox.Show("There were errors saving data, do you wish to continue without saving?", "Save Data", MessageBoxButtons.YesNo, MessageBoxIcon.Error) == DialogResult.Yes)
					this.Close();
			}
		}

		/// <summary>
		/// Each selected row is removed from the list view and from all three maps, so a later save
		/// leaves that link out.
		/// </summary>
		private void btnRemove_Click(object sender, System.EventArgs e)
		{
			if(this.lvwWSIDsToWIDs.SelectedItems.Count > 0)
			{
				foreach(ListViewItem lvi in this.lvwWSIDsToWIDs.SelectedItems)
				{
					// Unboxing the stored WSID throws if a list row is missing from the reverse
					// map.
					int WSID = (int)this.m_oWSIDToWIDTableReverse[lvi];
					this.m_oWSIDToWIDTableReverse.Remove(lvi);
					this.m_oWSIDToWIDTable.Remove(WSID);
					this.m_oWSIDToWIDLinks.Remove(WSID);
					this.lvwWSIDsToWIDs.Items.Remove(lvi);
				}
				// Set once per click, however many rows were removed.
				this.m_isDirty = true;
			}
			else
			{
				MessageBox.Show("Please select an item before trying to remove it.", "Remove Items", MessageBoxButtons.OK, MessageBoxIcon.Error);
			}
		}

		private void btnAddCombo_Click(object sender, System.EventArgs e)
		{
			// -1 stays in place when a combo has no selection, and AddItem then refuses the add.
			int WSID = -1, WID = -1;

			if(this.cboWindows.SelectedItem != null)
			{
				// The selected item is the same object that was used as the key when loading, so
				// this reference lookup finds its id.
				WID = (int)m_oCboToWIDs[this.cboWindows.SelectedItem];
			}
			
			if(this.cboWindowSets.SelectedItem != null)
			{
				WSID = (int)m_oCboToWSIDs[this.cboWindowSets.SelectedItem];
			}

			if(AddItem(WSID, WID))
			{
				// Clearing a selection fires ComboBoxChanged, which also disables the add button.
				this.cboWindows.SelectedItem = null;
				this.cboWindowSets.SelectedItem = null;
				// Disabled here as well, in case clearing the selections did not raise the change
				// event.
				this.btnAddCombo.Enabled = false;
				this.cboWindowSets.Focus();
			}
		}

		private void btnAddText_Click(object sender, System.EventArgs e)
		{
			// Each id starts at -1 and stays there if its text box is empty.
			int WSID = -1, WID = -1;

			if(this.txtWindow.Text.Length > 0)
			{
				try
				{
					// Int32.Parse throws on non-digits and on out-of-range values such as
					// "3000000000", and both cases end here. Empty text leaves -1.
					WID = Int32.Parse(this.txtWindow.Text);
				}
				catch
				{
					MessageBox.Show("Please enter a valid WID", "WindowID Validation", MessageBoxButtons.OK, MessageBoxIcon.Error);
					return;
				}
			}

			if(this.txtWindowSet.Text.Length > 0)
			{
				try
				{
					WSID = Int32.Parse(this.txtWindowSet.Text);
				}
				catch
				{
					MessageBox.Show("Please enter a valid WSID", "WindowSetID Validation", MessageBoxButtons.OK, MessageBoxIcon.Error);
					return;
				}
			}

			// An id is valid only if it was loaded. The window is checked first, so when both ids
			// are wrong only the window message shows.
			if(this.m_oWIDDescriptions[WID] == null)
			{
				MessageBox.Show("Please enter a valid WID", "WindowID Validation", MessageBoxButtons.OK, MessageBoxIcon.Error);
				return;
			}

			// The same check as for the window: a WSID with no loaded name is rejected before
			// AddItem can throw on its ToString.
			if(this.m_oWSIDDescriptions[WSID] == null)
			{
				MessageBox.Show("Please enter a valid WSID", "WindowSetID Validation", MessageBoxButtons.OK, MessageBoxIcon.Error);
				return;
			}

			if(AddItem(WSID, WID))
			{
				// Clearing the boxes raises TextBoxChanged, which keeps the button disabled until
				// both boxes are filled again.
				this.txtWindow.Text = "";
				this.txtWindowSet.Text = "";
				this.btnAddText.Enabled = false;
				this.txtWindowSet.Focus();
			}
		}

		/// <summary>
		/// Shared by both combos. Adding needs a choice in each.
		/// </summary>
		private void ComboBoxChanged(object sender, System.EventArgs e)
		{
			// Both combos must have a selection before this button is enabled.
			this.btnAddCombo.Enabled = ((this.cboWindowSets.SelectedItem != null) && (this.cboWindows.SelectedItem != null));
		}

		private void TextBoxChanged(object sender, System.EventArgs e)
		{
			// Only whether each box has text is checked here. Parsing and the check that the ids
			// exist wait for the click.
			this.btnAddText.Enabled = ((this.txtWindowSet.Text.Length > 0) && (this.txtWindow.Text.Length > 0));
		}

		#endregion
	}
}
