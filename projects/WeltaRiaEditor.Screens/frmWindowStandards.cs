/*
 * Shows the window standards stored in the WindowStandards table for one window id and group id,
 * and lets the user add, edit, copy, rename, delete and toggle the configurator visibility of each
 * one. Every database step opens its own connection from the app object, and most actions then
 * call LoadStandards, which refills the list and disables the selection buttons until CheckButtons
 * turns them on again. Adding and editing go through CallParadigm, which gets either the full
 * product context or nulls, depending on the series id. Deleting a standard also removes the
 * WindowsetStandards rows whose XML mentions its GUID. Column clicks sort the list and flip the
 * direction on repeated clicks.
 */
using System;
using System.Drawing;
using System.Collections;
using System.ComponentModel;
using System.Windows.Forms;
using System.Data.SqlClient;
using System.Data;

using TormeVex;

namespace WeltaRiaEditor
{
	/// <summary>
	/// Summary description for frmWindowStandards.
	/// </summary>
	public class frmWindowStandards : System.Windows.Forms.Form
	{
		#region Class AttributesProg
		//===========================================================
		// Class AttributesProg
		//===========================================================
		private class Standards
		{
			/// <summary>
			/// Text shown in the first list column, through ToString.
			/// </summary>
			public string Name;
			/// <summary>
			/// StandardID key of the row; every update, copy and delete looks the row up by this
			/// value.
			/// </summary>
			public Guid ID;
			/// <summary>
			/// Taken from VisibleInConfigurator, where a database null counts as visible.
			/// </summary>
			public bool Visible;

			public Standards()
			{
			}

			public override string ToString()
			{
				return this.Name;
			}
		}
		#endregion


		#region ClassVariables
		//===========================================================
		// ClassVariables
		//===========================================================
		int	m_iColumn;
		/// <summary>
		/// Direction used with m_iColumn; clicking the same column again flips it.
		/// </summary>
		System.Windows.Forms.SortOrder m_eSortOrder;
		/// <summary>
		/// Value type for each list column, indexed by column number and handed to the comparer; it
		/// has one entry for each of the two columns.
		/// </summary>
		Type [] m_oTypes;
		/// <summary>
		/// Used as the WID filter when loading and passed on to CallParadigm.
		/// </summary>
		int iWindowID;
		Guid gGroupID;
		/// <summary>
		/// A value above -1 means a product context exists and the five context ids go to
		/// CallParadigm; otherwise nulls go instead.
		/// </summary>
		int iSeriesID;
		int iProductTypeID;
		int iShapeID;
		int iBaseProductTypeID;
		int iProductConfigID;
		private EditorAppObject _appObject;
		/// <summary>
		/// Passed unchanged to CallParadigm when adding or editing.
		/// </summary>
		private ArrayList alAllowedGuids;
		private System.Windows.Forms.Panel panel1;
		private System.Windows.Forms.Button butClose;
		private System.Windows.Forms.Panel panel2;
		private System.Windows.Forms.GroupBox groupBox1;
		private System.Windows.Forms.Panel panel7;
		private System.Windows.Forms.Button butVisible;
		private System.Windows.Forms.Button butRename;
		private System.Windows.Forms.Button butCopy;
		private System.Windows.Forms.Button butDelete;
		private System.Windows.Forms.Button butEdit;
		private System.Windows.Forms.Button butAdd;
		private System.Windows.Forms.Panel panel8;
		private System.Windows.Forms.ListView listView1;
		private System.Windows.Forms.ColumnHeader columnHeader1;
		private System.Windows.Forms.ColumnHeader columnHeader2;
		/// <summary>
		/// Required designer variable.
		/// </summary>
		private System.ComponentModel.Container components = null;


		#endregion
		#region ClassCode
		//===========================================================
		// ClassCode
		//===========================================================
		public frmWindowStandards(int WindowID, int SeriesID, int ProductTypeID, int ShapeID, int BaseProductTypeID, int ProductConfigID, EditorAppObject appObject, Guid GroupID, ArrayList AllowedGuids, Icon FormIcon)
		{
			//
			// Required for Windows Form Designer support
			//
			InitializeComponent();
			_appObject = appObject;
			Icon = FormIcon;

			// Sorting starts on column 0, ascending, so the first click on column 0 switches to
			// descending.
			m_iColumn			 = 0;
			m_eSortOrder		 = System.Windows.Forms.SortOrder.Ascending;
			m_oTypes			 = new Type[2];
			m_oTypes[0]			 = typeof(string);
			m_oTypes[1]			 = typeof(string);
			// Column clicks are wired here and not in InitializeComponent, so they only work after
			// the form is built this way.
			listView1.ColumnClick += new ColumnClickEventHandler(this.listView1_ColumnClick);

			// These values must be stored before LoadStandards, because its query reads iWindowID
			// and gGroupID.
			this.iWindowID = WindowID;
			this.gGroupID = GroupID;
			this.alAllowedGuids = AllowedGuids;
			this.iSeriesID = SeriesID; 
			this.iProductTypeID = ProductTypeID; 
			this.iShapeID = ShapeID; 
			this.iBaseProductTypeID = BaseProductTypeID; 
			this.iProductConfigID = ProductConfigID; 

			LoadStandards();
		}

		protected override void Dispose( bool disposing )
		{
			// Disposes designer components only on an explicit dispose, not from the finalizer
			// path.
			if( disposing )
			{
				if (components != null) 
				{
					components.Dispose();
				}
			}
			base.Dispose( disposing );
		}


		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(frmWindowStandards));
            this.panel1 = new System.Windows.Forms.Panel();
            this.butClose = new System.Windows.Forms.Button();
            this.panel2 = new System.Windows.Forms.Panel();
            this.groupBox1 = new System.Windows.Forms.GroupBox();
            this.panel8 = new System.Windows.Forms.Panel();
            this.listView1 = new System.Windows.Forms.ListView();
            this.columnHeader1 = new System.Windows.Forms.ColumnHeader();
            this.columnHeader2 = new System.Windows.Forms.ColumnHeader();
            this.panel7 = new System.Windows.Forms.Panel();
            this.butVisible = new System.Windows.Forms.Button();
            this.butRename = new System.Windows.Forms.Button();
            this.butCopy = new System.Windows.Forms.Button();
            this.butDelete = new System.Windows.Forms.Button();
            this.butEdit = new System.Windows.Forms.Button();
            this.butAdd = new System.Windows.Forms.Button();
            this.panel1.SuspendLayout();
            this.panel2.SuspendLayout();
            this.groupBox1.SuspendLayout();
            this.panel8.SuspendLayout();
            this.panel7.SuspendLayout();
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
            resources.ApplyResources(this.butClose, "butClose");
            this.butClose.Name = "butClose";
            this.butClose.Click += new System.EventHandler(this.butClose_Click);
            // 
            // panel2
            // 
            this.panel2.Controls.Add(this.groupBox1);
            resources.ApplyResources(this.panel2, "panel2");
            this.panel2.Name = "panel2";
            // 
            // groupBox1
            // 
            this.groupBox1.Controls.Add(this.panel8);
            this.groupBox1.Controls.Add(this.panel7);
            resources.ApplyResources(this.groupBox1, "groupBox1");
            this.groupBox1.Name = "groupBox1";
            this.groupBox1.TabStop = false;
            // 
            // panel8
            // 
            this.panel8.Controls.Add(this.listView1);
            resources.ApplyResources(this.panel8, "panel8");
            this.panel8.Name = "panel8";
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
            this.listView1.SelectedIndexChanged += new System.EventHandler(this.listView1_SelectedIndexChanged);
            // 
            // columnHeader1
            // 
            resources.ApplyResources(this.columnHeader1, "columnHeader1");
            // 
            // columnHeader2
            // 
            resources.ApplyResources(this.columnHeader2, "columnHeader2");
            // 
            // panel7
            // 
            this.panel7.Controls.Add(this.butVisible);
            this.panel7.Controls.Add(this.butRename);
            this.panel7.Controls.Add(this.butCopy);
            this.panel7.Controls.Add(this.butDelete);
            this.panel7.Controls.Add(this.butEdit);
            this.panel7.Controls.Add(this.butAdd);
            resources.ApplyResources(this.panel7, "panel7");
            this.panel7.Name = "panel7";
            // 
            // butVisible
            // 
            resources.ApplyResources(this.butVisible, "butVisible");
            this.butVisible.Name = "butVisible";
            this.butVisible.Click += new System.EventHandler(this.butVisible_Click);
            // 
            // butRename
            // 
            resources.ApplyResources(this.butRename, "butRename");
            this.butRename.Name = "butRename";
            this.butRename.Click += new System.EventHandler(this.butRename_Click);
            // 
            // butCopy
            // 
            resources.ApplyResources(this.butCopy, "butCopy");
            this.butCopy.Name = "butCopy";
            this.butCopy.Click += new System.EventHandler(this.butCopy_Click);
            // 
            // butDelete
            // 
            resources.ApplyResources(this.butDelete, "butDelete");
            this.butDelete.Name = "butDelete";
            this.butDelete.Click += new System.EventHandler(this.butDelete_Click);
            // 
            // butEdit
            // 
            resources.ApplyResources(this.butEdit, "butEdit");
            this.butEdit.Name = "butEdit";
            this.butEdit.Click += new System.EventHandler(this.butEdit_Click);
            // 
            // butAdd
            // 
            resources.ApplyResources(this.butAdd, "butAdd");
            this.butAdd.Name = "butAdd";
            this.butAdd.Click += new System.EventHandler(this.butAdd_Click);
            // 
            // frmWindowStandards
            // 
            resources.ApplyResources(this, "$this");
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.panel2);
            this.Controls.Add(this.panel1);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "frmWindowStandards";
            this.ShowInTaskbar = false;
            this.panel1.ResumeLayout(false);
            this.panel2.ResumeLayout(false);
            this.groupBox1.ResumeLayout(false);
            this.panel8.ResumeLayout(false);
            this.panel7.ResumeLayout(false);
            this.ResumeLayout(false);

		}


		/// <summary>
		/// Reloads every standard for the current window and group into the list and resets the
		/// selection-dependent buttons; each action handler calls it to show the database state.
		/// </summary>
		private void LoadStandards()
		{
			//Get list of window standards for WID
			string sql = "select * from windowstandards where WID = @WID and groupid = @GroupID";
			DataSet ds;
            using (SqlConnection conn = this._appObject.GetOpenBrandPPConnection())
            {
                using (SqlCommand cmd = new SqlCommand(sql, conn))
			{
				cmd.CommandType = CommandType.Text;
				cmd.Parameters.AddWithValue("@WID", iWindowID);
				// The group GUID is sent as a string parameter, the same way the other methods
				// pass their GUIDs.
				cmd.Parameters.AddWithValue("@GroupID", gGroupID.ToString());

				SqlDataAdapter da = new SqlDataAdapter(cmd);
				ds = new DataSet();
				// The data is filled under the name WindowStandards, and it is the only table, so
				// ds.Tables[0] below refers to it.
				da.Fill(ds, "WindowStandards");
					}

            } //object conn disposer


			listView1.BeginUpdate();

			listView1.Items.Clear();


			// The sorter is cleared so the refill keeps query order; the stored column and
			// direction stay, so the next header click goes on from them.
			listView1.ListViewItemSorter = null;

			Standards stand;

			if(ds.Tables[0].Rows.Count > 0)
			{
				foreach(DataRow dr in ds.Tables[0].Rows)
				{
					// Define the list items
					ListViewItem lvi = new ListViewItem();
					stand = new Standards();
					stand.ID = (Guid)dr["StandardID"];
					stand.Name = (string)dr["Name"];
					// Null means visible; 1 means visible and any other value hidden. For example,
					// a null shows True, 0 shows False and 1 shows True.
					if(dr["VisibleInConfigurator"] != System.DBNull.Value)
					{
						if((int)dr["VisibleInConfigurator"] == 1)
						{
							stand.Visible = true;
						}
						else
						{
							stand.Visible = false;
						}
					}
					else
					{
						stand.Visible = true;
					}
					lvi.Text = stand.Name;
					// The second column shows the bool as text, "True" or "False".
					lvi.SubItems.Add(stand.Visible.ToString());
					// Tag keeps the Standards object, so handlers read the ID and name from the
					// selected item.
					lvi.Tag	 = stand;

					// Load the list view
					listView1.Items.Add(lvi);
				}	
			}

			listView1.EndUpdate();

			// Clearing the items drops the selection, so these buttons are disabled until a new
			// selection calls CheckButtons.
			butCopy.Enabled = false;
			butDelete.Enabled = false;
			butEdit.Enabled = false;
			butRename.Enabled = false;
			butVisible.Enabled = false;
		}
			

		/// <summary>
		/// Copies the selected row under a new GUID and then asks for a name, starting from the
		/// source name. If the user cancels, the list is reloaded here so the copy appears under
		/// its old name; on OK, RenameStandard has already reloaded it.
		/// </summary>
		private void butCopy_Click(object sender, System.EventArgs e)
		{
			if(listView1.SelectedItems.Count == 1)
			{
				Standards stand = (Standards)listView1.SelectedItems[0].Tag;
				Guid guid1 = Guid.NewGuid();
				// CopyStandard returns false when the source row is not found.
				if(CopyStandard(stand, guid1))
				{
					if(!this.RenameStandard(guid1, stand.Name))
					{
						LoadStandards();
					}
				}
				else
				{
					TormeVex.ZALDETIABox.Show("Failed copying standard.", this.Text);
				}
			}
		}

		/// <summary>
		/// EditStandard reloads the list, which replaces every item, so the loop reselects the
		/// edited standard by ID.
		/// </summary>
		private void butEdit_Click(object sender, System.EventArgs e)
		{
			if(listView1.SelectedItems.Count == 1)
			{
				Standards stand = (Standards)listView1.SelectedItems[0].Tag;
				EditStandard(stand);
				// Go to selected Standard
				foreach(ListViewItem lvi in listView1.Items)
				{
					if(((Standards)lvi.Tag).ID == stand.ID)
					{
						lvi.Selected = true;
					}
				}
			}
		}

		private void butDelete_Click(object sender, System.EventArgs e)
		{
			if(listView1.SelectedItems.Count == 1)
			{
				// Nothing is deleted unless the user answers Yes.
				DialogResult dr = MessageBox.Show(this, "Warning - Any WindowSet Standards that use this window standard will also be deleted.  This process can take a long time if there are thousands of defined standards.", this.Text, MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation);
				if(dr == DialogResult.Yes)
				{				
					Standards stand = (Standards)listView1.SelectedItems[0].Tag;
					// The standard row is deleted first, then the window set standards that
					// mention it, and then the list is refreshed.
					DeleteStandard(stand.ID);
					DeleteWindowSetStandards(stand.ID);
					LoadStandards();
				}
			}
		}

		/// <summary>
		/// Reads StandardID and xml from every WindowsetStandards row and keeps the ids whose xml
		/// text contains the GUID string. All reads finish before any delete, because the open
		/// reader holds the shared connection.
		/// </summary>
		private void DeleteWindowSetStandards(Guid WindowStandardID)
		{
			ArrayList alDelete = new ArrayList();
			//Check if any of the window standards has the one deleted, remove it from standards.
            using (SqlConnection conn = this._appObject.GetOpenBrandPPConnection())
            {
                using (SqlCommand cmd = new SqlCommand("select StandardID, xml from WindowsetStandards", conn))
                {
                    using (SqlDataReader dr = cmd.ExecuteReader())
					{
						while(dr.Read())
						{
							// This is a plain text search in the XML for the GUID string, not a
							// parsed lookup.
							if(dr.GetString(1).IndexOf(WindowStandardID.ToString())>0)
							{
								alDelete.Add(dr.GetGuid(0));
							}
						}
						// The reader must be closed before the delete commands below run on the
						// same connection.
						dr.Close();
					}
				}

				//Delete the windowsetstandards that have the deleted component
				this.DeleteWindowSetStandards(alDelete, conn);
			}
		}

		/// <summary>
		/// Runs one delete for each collected id on the caller's open connection; an empty list
		/// runs no commands.
		/// </summary>
		private void DeleteWindowSetStandards(ArrayList alDelete, SqlConnection pplusConn)
		{
			foreach(Guid guidKey in alDelete)
			{
				using(SqlCommand cmd = new SqlCommand("delete from windowsetstandards where standardid = @StandardID", pplusConn))
				{
					cmd.Parameters.AddWithValue("@StandardID", guidKey.ToString());
					cmd.ExecuteNonQuery();
				}
			}
		}

		private void butAdd_Click(object sender, System.EventArgs e)
		{
			this.AddStandard();
		}
			    #endregion


		#region Database
		//===========================================================
		// Database
		//===========================================================

		private void DeleteStandard(Guid StandardID)
		{
			// Removes only the WindowStandards row; callers handle the related window set
			// standards.
			string sql = "delete from WindowStandards where StandardID = @StandardID";
            using (SqlConnection conn = this._appObject.GetOpenBrandPPConnection())
            {
                using (SqlCommand cmd = new SqlCommand(sql, conn))
			{
				cmd.Parameters.AddWithValue("@StandardID", StandardID.ToString());
				cmd.ExecuteNonQuery();
			}

        }//object conn disposer
		}

		/// <summary>
		/// Loads the source row with its key schema, so the command builder can create an INSERT,
		/// and adds a new row copying the listed columns under newID. Returns true once Update has
		/// run and false when the source row is missing.
		/// </summary>
		private bool CopyStandard(Standards s, Guid newID)
		{
			string sql = "select * from WindowStandards where StandardID = @StandardID";
			SqlDataAdapter da;
			DataSet ds;
			DataRow drFrom;
			DataRow drTo;

			bool bResult = false;

            using (SqlConnection conn = this._appObject.GetOpenBrandPPConnection())
            {
                using (SqlCommand cmd = new SqlCommand(sql, conn))
			{
				cmd.CommandType = CommandType.Text;
				cmd.Parameters.AddWithValue("@StandardID", s.ID.ToString());
				da = new SqlDataAdapter(cmd);
				// The primary key has to be loaded for SqlCommandBuilder to generate commands for
				// Update.
				da.MissingSchemaAction = MissingSchemaAction.AddWithKey;
				
				SqlCommandBuilder cb = new SqlCommandBuilder(da);

				ds = new DataSet();
				da.Fill(ds, "WindowStandards");

				if(ds.Tables[0].Rows.Count > 0)
				{
					drFrom = ds.Tables[0].Rows[0];

					drTo = ds.Tables[0].NewRow();

					// Only StandardID changes; the name stays the same until the rename step in
					// butCopy_Click.
					drTo["StandardID"] 				= newID;
					drTo["Width"] 					= drFrom["Width"];
					drTo["Height"] 					= drFrom["Height"];
					drTo["XML"]			 			= drFrom["XML"];
					drTo["Name"] 					= drFrom["Name"];
					drTo["WID"] 					= drFrom["WID"];
					drTo["WSID"] 					= drFrom["WSID"];
					drTo["HashValue"] 				= drFrom["HashValue"];
					drTo["VisibleInConfigurator"] 	= drFrom["VisibleInConfigurator"];
					drTo["GroupID"] 				= drFrom["GroupID"];

					ds.Tables[0].Rows.Add(drTo);

					// The command builder turns the added row into an INSERT here.
					da.Update(ds, "WindowStandards");
					bResult = true;
				}
			}
        }//object conn disposer
			return bResult;
		}

		/// <summary>
		/// Shows the name dialog filled with CurrentName. On OK it writes the new name, reloads and
		/// returns true; on cancel it writes nothing and returns false.
		/// </summary>
		private bool RenameStandard(Guid StandardID, string CurrentName)
		{
			bool bResult = false;

			WindowStandardName frmName = new WindowStandardName("Window Standard Name", "Name");
			frmName.Name = CurrentName;
			frmName.ShowDialog(this);
			if(frmName.DialogResult == DialogResult.OK)
			{	
				RenameWindowStandard(StandardID, frmName.Name);
				LoadStandards();
				bResult = true;
			}
			return bResult;
		}

		/// <summary>
		/// Fills the single row, changes Name and lets the command builder send an UPDATE keyed on
		/// StandardID; if no row matches, Update has nothing to send.
		/// </summary>
		private void RenameWindowStandard(Guid StandardID, string Name)
		{
			string sql = "Select * from windowstandards where standardid = @StandardID";
			DataSet ds;
            using (SqlConnection conn = this._appObject.GetOpenBrandPPConnection())
            {
                using (SqlCommand cmd = new SqlCommand(sql, conn))
				{
					cmd.CommandType = CommandType.Text;
					cmd.Parameters.AddWithValue("@StandardID", StandardID.ToString());

					SqlDataAdapter da = new SqlDataAdapter(cmd);
					ds = new DataSet();
					SqlCommandBuilder cb = new SqlCommandBuilder(da);
					// Set before Fill so the key information needed for the generated UPDATE is
					// loaded.
					da.MissingSchemaAction = MissingSchemaAction.AddWithKey;
					da.Fill(ds, "WindowStandards");
					if(ds.Tables[0].Rows.Count > 0)
					{
						ds.Tables[0].Rows[0]["Name"] = Name;
					}
					da.Update(ds, "WindowStandards");
				}
            } //object conn disposer
		}

		private void SetVisibleFlag(Guid ID, bool Visible)
		{
			string sql = "Select * from windowstandards where standardid = @StandardID";
			DataSet ds;
            using (SqlConnection conn = this._appObject.GetOpenBrandPPConnection())
            {
                using (SqlCommand cmd = new SqlCommand(sql, conn))
				{
					cmd.CommandType = CommandType.Text;
					cmd.Parameters.AddWithValue("@StandardID", ID.ToString());

					SqlDataAdapter da = new SqlDataAdapter(cmd);
					ds = new DataSet();
					SqlCommandBuilder cb = new SqlCommandBuilder(da);
					da.MissingSchemaAction = MissingSchemaAction.AddWithKey;
					da.Fill(ds, "WindowStandards");
					if(ds.Tables[0].Rows.Count > 0)
					{
						// Convert.ToInt32 turns true into 1 and false into 0, which matches the
						// way LoadStandards reads the column.
						ds.Tables[0].Rows[0]["VisibleInConfigurator"] = Convert.ToInt32(Visible);
					}
					da.Update(ds, "WindowStandards");
				}
            } //object conn disposer
		}


		#endregion

		/// <summary>
		/// Starts the external standard editor with or without product context. On success it
		/// reloads the list; on failure it shows a message and leaves the list as it was.
		/// </summary>
		private void EditStandard(Standards standard)
		{
			CallParadigm cp = new CallParadigm(_appObject, this.Icon);
			if(this.iSeriesID > -1)
			{
				if(cp.EditWindowStandard(iWindowID, iSeriesID, iProductTypeID, iShapeID, iBaseProductTypeID, iProductConfigID, standard.ID, alAllowedGuids,standard.Name, gGroupID))
				{
					this.LoadStandards();
				}
				else
				{
					TormeVex.ZALDETIABox.Show("Failed to edit standard.", this.Text );
				}
			}
			else
			{
				if(cp.EditWindowStandard(iWindowID, null, null, null, null, null, standard.ID, alAllowedGuids, standard.Name, gGroupID))
				{
					this.LoadStandards();
				}
				else
				{
					TormeVex.ZALDETIABox.Show("Failed to edit standard.", this.Text );
				}
			}

		}

		/// <summary>
		/// Has CallParadigm create a standard, then asks for its name. If the dialog is cancelled,
		/// the new row is deleted so no unnamed standard remains.
		/// </summary>
		private void AddStandard()
		{
			Guid guidKey = new Guid();
			CallParadigm cp = new CallParadigm(_appObject, this.Icon);
			if(this.iSeriesID > -1)
			{
				// guidKey is passed by ref; the rename or delete below then uses it as the new
				// standard's id.
				if(cp.NewWindowStandard(iWindowID, iSeriesID, iProductTypeID, iShapeID, iBaseProductTypeID, iProductConfigID, ref guidKey, alAllowedGuids, gGroupID))
				{
					WindowStandardName frmName = new WindowStandardName("Window Standard Name", "Name");
					frmName.Name = "";
					frmName.ShowDialog(this);
					if(frmName.DialogResult == DialogResult.OK)
					{
						this.RenameWindowStandard(guidKey, frmName.Name);	
						LoadStandards();
					}
					else
					{
						// The cancel path deletes the created row and does not reload, since the
						// list was never refreshed to show it.
						DeleteStandard(guidKey);
					}
				}
				else
				{
					TormeVex.ZALDETIABox.Show("Failed to add window standard." , this.Text);
				}
			}
			else
			{
				if(cp.NewWindowStandard(iWindowID, null, null, null, null, null, ref guidKey, alAllowedGuids, gGroupID))
				{
					WindowStandardName frmName = new WindowStandardName("Window Standard Name", "Name");
					frmName.Name = "";
					frmName.ShowDialog(this);
					if(frmName.DialogResult == DialogResult.OK)
					{
						this.RenameWindowStandard(guidKey, frmName.Name);	
						LoadStandards();
					}
					else
					{
						DeleteStandard(guidKey);
					}
				}
				else
				{
					TormeVex.ZALDETIABox.Show("Failed to add window standard." , this.Text);
				}
			}
		}

		private void butRename_Click(object sender, System.EventArgs e)
		{
			if(listView1.SelectedItems.Count == 1)
			{
				Standards stand = (Standards)listView1.SelectedItems[0].Tag;
				// RenameStandard returns true only after the user confirmed and the name was
				// written.
				if(RenameStandard(stand.ID, stand.Name))
				{
					LoadStandards();
				}
			}
		}

		private void butClose_Click(object sender, System.EventArgs e)
		{
            // When the form is shown with ShowDialog, setting DialogResult closes it with OK.
            this.DialogResult = DialogResult.OK;
		}

		private void listStandards_SelectedIndexChanged(object sender, System.EventArgs e)
		{
			CheckButtons();
		}

		/// <summary>
		/// MultiSelect is off, so any selection means exactly one item and all five buttons can act
		/// on it.
		/// </summary>
		private void CheckButtons()
		{
			if(listView1.SelectedItems.Count == 0)
			{
				butCopy.Enabled = false;
				butDelete.Enabled = false;
				butEdit.Enabled = false;
				butRename.Enabled = false;
				butVisible.Enabled = false;
			}
			else
			{
				butCopy.Enabled = true;
				butDelete.Enabled = true;
				butEdit.Enabled = true;
				butRename.Enabled = true;
				butVisible.Enabled = true;
			}
		}

		private void listStandards_DoubleClick(object sender, System.EventArgs e)
		{
			if(listView1.SelectedItems.Count == 1)
			{
				Standards stand = (Standards)listView1.SelectedItems[0].Tag;
				EditStandard(stand);
				// Go to selected Standard
				foreach(ListViewItem lvi in listView1.Items)
				{
					if(((Standards)lvi.Tag).ID == stand.ID)
					{
						lvi.Selected = true;
					}
				}
			}
		}

		/// <summary>
		/// Writes the opposite of the cached flag and reloads. For example, a row with a null value
		/// shows True, so clicking stores 0 and it then shows False.
		/// </summary>
		private void butVisible_Click(object sender, System.EventArgs e)
		{
			if(listView1.SelectedItems.Count == 1)
			{
				Standards stand = (Standards)listView1.SelectedItems[0].Tag;
				SetVisibleFlag(stand.ID, !stand.Visible);
				LoadStandards();
			}
		}

		private void listView1_SelectedIndexChanged(object sender, System.EventArgs e)
		{
			CheckButtons();
		}
		/// <summary>
		/// A click on a new column sorts ascending; a second click on the same column flips the
		/// direction. For example, clicking column 1 twice gives ascending, then descending.
		/// </summary>
		private void listView1_ColumnClick(object sender, ColumnClickEventArgs e)
		{
			Type	 type = m_oTypes[e.Column];
			if (e.Column != m_iColumn)
			{
				m_iColumn		 = e.Column;
				m_eSortOrder	 = System.Windows.Forms.SortOrder.Ascending;
			}
			else
			{
				if (m_eSortOrder == System.Windows.Forms.SortOrder.Ascending) 
					m_eSortOrder = System.Windows.Forms.SortOrder.Descending;
				else
					m_eSortOrder = System.Windows.Forms.SortOrder.Ascending;
			}

			// Assigning a new comparer makes the ListView sort right away with it.
			listView1.ListViewItemSorter = new TormeVex.ListViewItemComparer(e.Column, m_eSortOrder, type );
		}
	}
}
