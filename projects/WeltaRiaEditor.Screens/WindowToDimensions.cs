/*
 * Lets the user choose which dimensions belong to one window, in a modal dialog with two list
 * boxes. Initialize loads every dimension and the window's current ones from the database,
 * splitting them into an available list (DList) and an assigned list (Dimensions), with DOrig
 * keeping the assigned set as loaded. The move buttons shift items between the two lists in memory
 * and set bDirty, and DisplayLists redraws both boxes from the lists. Save writes the difference
 * to WindowsToDimensions and reloads, and CheckDirty offers that save before anything that reloads
 * or closes.
 */
using System;
using System.Drawing;
using System.Collections;
using System.ComponentModel;
using System.Data;
using System.Windows.Forms;
using System.Data.SqlClient;

namespace WeltaRiaEditor
{
	/// <summary>
	/// Summary description for WindowToDimensions.
	/// </summary>
	public class WindowToDimensions : System.Windows.Forms.Form
	{
		private int iWindowID;
		private EditorAppObject m_AO;
		private System.Windows.Forms.Button butCancel;
		private System.Windows.Forms.Button butSave;
		private System.Windows.Forms.Panel panel1;
		private System.Windows.Forms.Button butRemoveAll;
		private System.Windows.Forms.Button butRemove;
		private System.Windows.Forms.Button butAdd;
		private System.Windows.Forms.Button butAddAll;
		private System.Windows.Forms.Label label2;
		private System.Windows.Forms.Label label1;
		private System.Windows.Forms.ListBox lstDimensions;
		private System.Windows.Forms.ListBox lstDimensionList;
		private System.Windows.Forms.Button butEditDim;
		private System.Windows.Forms.Button butAddDim;
        /// <summary>
        /// Dimensions not yet linked to the window, shown in lstDimensionList.
        /// </summary>
        private System.Collections.ArrayList DList;
		/// <summary>
		/// Dimensions linked to the window as currently edited, shown in lstDimensions and written
		/// by Save.
		/// </summary>
		private System.Collections.ArrayList Dimensions;
		/// <summary>
		/// Dimensions linked when the lists were last loaded; Save inserts only entries that are
		/// absent from here.
		/// </summary>
		private System.Collections.ArrayList DOrig;
		/// <summary>
		/// Required designer variable.
		/// </summary>
		private System.ComponentModel.Container components = null;
		/// <summary>
		/// Set by every move button and cleared by Save, by a No in CheckDirty, and at the end of
		/// the constructor.
		/// </summary>
		private bool bDirty;
		public WindowToDimensions(int WindowID, EditorAppObject AO)
		{
			//
			// Required for Windows Form Designer support
			//
			InitializeComponent();
			iWindowID = WindowID;
			m_AO = AO;
            if (m_AO != null && m_AO.AppIcon != null)
            {
                this.Icon = m_AO.AppIcon;
            }
			// Initialize opens its connection through m_AO, so AO must not be null for the form to
			// construct. bDirty is cleared after loading so that the first view counts as
			// unchanged.
			Initialize();
			bDirty = false;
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
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(WindowToDimensions));
            this.butCancel = new System.Windows.Forms.Button();
            this.butSave = new System.Windows.Forms.Button();
            this.butEditDim = new System.Windows.Forms.Button();
            this.panel1 = new System.Windows.Forms.Panel();
            this.butRemoveAll = new System.Windows.Forms.Button();
            this.butRemove = new System.Windows.Forms.Button();
            this.butAdd = new System.Windows.Forms.Button();
            this.butAddAll = new System.Windows.Forms.Button();
            this.label2 = new System.Windows.Forms.Label();
            this.label1 = new System.Windows.Forms.Label();
            this.lstDimensions = new System.Windows.Forms.ListBox();
            this.lstDimensionList = new System.Windows.Forms.ListBox();
            this.butAddDim = new System.Windows.Forms.Button();
            this.panel1.SuspendLayout();
            this.SuspendLayout();
            // 
            // butCancel
            // 
            resources.ApplyResources(this.butCancel, "butCancel");
            this.butCancel.Name = "butCancel";
            this.butCancel.Click += new System.EventHandler(this.butCancel_Click);
            // 
            // butSave
            // 
            resources.ApplyResources(this.butSave, "butSave");
            this.butSave.Name = "butSave";
            this.butSave.Click += new System.EventHandler(this.butSave_Click);
            // 
            // butEditDim
            // 
            resources.ApplyResources(this.butEditDim, "butEditDim");
            this.butEditDim.Name = "butEditDim";
            this.butEditDim.Click += new System.EventHandler(this.butEditDim_Click);
            // 
            // panel1
            // 
            this.panel1.Controls.Add(this.butRemoveAll);
            this.panel1.Controls.Add(this.butRemove);
            this.panel1.Controls.Add(this.butAdd);
            this.panel1.Controls.Add(this.butAddAll);
            resources.ApplyResources(this.panel1, "panel1");
            this.panel1.Name = "panel1";
            // 
            // butRemoveAll
            // 
            resources.ApplyResources(this.butRemoveAll, "butRemoveAll");
            this.butRemoveAll.Name = "butRemoveAll";
            this.butRemoveAll.Click += new System.EventHandler(this.butRemoveAll_Click);
            // 
            // butRemove
            // 
            resources.ApplyResources(this.butRemove, "butRemove");
            this.butRemove.Name = "butRemove";
            this.butRemove.Click += new System.EventHandler(this.butRemove_Click);
            // 
            // butAdd
            // 
            resources.ApplyResources(this.butAdd, "butAdd");
            this.butAdd.Name = "butAdd";
            this.butAdd.Click += new System.EventHandler(this.butAdd_Click);
            // 
            // butAddAll
            // 
            resources.ApplyResources(this.butAddAll, "butAddAll");
            this.butAddAll.Name = "butAddAll";
            this.butAddAll.Click += new System.EventHandler(this.butAddAll_Click);
            // 
            // label2
            // 
            resources.ApplyResources(this.label2, "label2");
            this.label2.Name = "label2";
            // 
            // label1
            // 
            resources.ApplyResources(this.label1, "label1");
            this.label1.Name = "label1";
            // 
            // lstDimensions
            // 
            resources.ApplyResources(this.lstDimensions, "lstDimensions");
            this.lstDimensions.Name = "lstDimensions";
            this.lstDimensions.SelectionMode = System.Windows.Forms.SelectionMode.MultiExtended;
            // 
            // lstDimensionList
            // 
            resources.ApplyResources(this.lstDimensionList, "lstDimensionList");
            this.lstDimensionList.Name = "lstDimensionList";
            this.lstDimensionList.SelectionMode = System.Windows.Forms.SelectionMode.MultiExtended;
            // 
            // butAddDim
            // 
            resources.ApplyResources(this.butAddDim, "butAddDim");
            this.butAddDim.Name = "butAddDim";
            this.butAddDim.Click += new System.EventHandler(this.butAddDim_Click);
            // 
            // WindowToDimensions
            // 
            resources.ApplyResources(this, "$this");
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.butAddDim);
            this.Controls.Add(this.butCancel);
            this.Controls.Add(this.butSave);
            this.Controls.Add(this.butEditDim);
            this.Controls.Add(this.panel1);
            this.Controls.Add(this.label2);
            this.Controls.Add(this.label1);
            this.Controls.Add(this.lstDimensions);
            this.Controls.Add(this.lstDimensionList);
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "WindowToDimensions";
            this.ShowInTaskbar = false;
            this.panel1.ResumeLayout(false);
            this.ResumeLayout(false);
            this.PerformLayout();

        }
		#endregion
		#region SQL
		/// <summary>
		/// Rebuilds all three lists from the database and discards unsaved moves. Both queries
		/// share one open connection, and each reader is disposed before the next command runs on
		/// it.
		/// </summary>
		private void Initialize()
		{
			lstDimensionList.Items.Clear();
			lstDimensions.Items.Clear();
			DList = new System.Collections.ArrayList();
			DOrig = new ArrayList();
			Dimensions = new ArrayList();
            Dimension d;

            String SQL = "select DimensionID, DisplayName from WindowDimensions order by DisplayName";

            using (SqlConnection con = m_AO.GetOpenBrandPPConnection())
            {
                using (SqlCommand cmd = new SqlCommand(SQL, con))
                {
                    cmd.CommandType = CommandType.Text;
                    using (SqlDataReader dr = cmd.ExecuteReader())
                    {
                        while (dr.Read())
                        {
                            d = new Dimension();
                            d.DimensionID = dr.GetGuid(0);
                            d.dname = dr.GetString(1);
                            DList.Add(d);
                        }
                    }
                }


                //update Dimensions with existing WindowDimensions
                SQL = "select WindowsToDimensions.DimensionID, WindowDimensions.DisplayName from WindowsToDimensions inner join WindowDimensions on WindowsToDimensions.DimensionID = WindowDimensions.DimensionID " +
                    "where WindowsToDimensions.WindowID = @WindowID order by WindowDimensions.DisplayName";
                using (SqlCommand cmd = new SqlCommand(SQL, con))
                {
                    cmd.CommandType = CommandType.Text;
                    cmd.Parameters.AddWithValue("@WindowID", iWindowID);
                    using (SqlDataReader dr = cmd.ExecuteReader())
                    {
                        while (dr.Read())
                        {
                            d = new Dimension();
                            d.DimensionID = dr.GetGuid(0);
                            d.dname = dr.GetString(1);
                            Dimensions.Add(d);
                            // The same object goes into both lists, so Save's DOrig.Contains finds
                            // loaded entries. Items later moved in from DList are separate objects
                            // and count as new.
                            DOrig.Add(d);
                        }
                    }
                } //end using 
            }	//end using (SqlConnection...

            //remove existing dimensions
            foreach (WeltaRiaEditor.Dimension d2 in Dimensions)
			    DList.Remove(d2);
		    DisplayLists();
		}
		#endregion
		/// <summary>
		/// Each box is cleared and then refilled in list order. After a load the boxes are sorted
		/// by name; after a move, the moved items appear at the end of the other box.
		/// </summary>
		private void DisplayLists()
		{
			lstDimensionList.Items.Clear();
			lstDimensionList.BeginUpdate();
			foreach(Dimension d in DList)
				lstDimensionList.Items.Add(d);
			lstDimensionList.EndUpdate();

			lstDimensions.Items.Clear();
			lstDimensions.BeginUpdate();
			foreach(Dimension d2 in Dimensions)
				lstDimensions.Items.Add(d2);
			lstDimensions.EndUpdate();
		}

		private void butEditDim_Click(object sender, System.EventArgs e)
		{
			// Offer to save first, because Initialize after the dialog rebuilds the lists from the
			// database. The selection is read before, as saving reloads the lists and clears it.
			// With multi-select, SelectedItem is the first selected entry, so only one dimension
			// is edited.
			object selected = lstDimensions.SelectedItem;
			CheckDirty();
			if (selected != null)
			{
                Dimension d = (Dimension)selected;
                frmWindowDimensionQsToAs f = new frmWindowDimensionQsToAs(d, iWindowID, m_AO);
				f.ShowDialog(this);
				Initialize();
			}
		}

		/// <summary>
		/// Hands a Dimension with Guid.Empty in place of an ID to the same editor that Edit uses,
		/// then reloads the lists to show its result.
		/// </summary>
		private void butAddDim_Click(object sender, System.EventArgs e)
		{
			CheckDirty();
            Dimension d = new Dimension();
            d.DimensionID = Guid.Empty;
			frmWindowDimensionQsToAs f = new frmWindowDimensionQsToAs(d, iWindowID, m_AO);
			f.ShowDialog(this);
			Initialize();
		}

		private void butSave_Click(object sender, System.EventArgs e)
		{
			Save();
		}

		/// <summary>
		/// Closes with OK whether or not the user chose to save.
		/// </summary>
		private void butCancel_Click(object sender, System.EventArgs e)
		{
			CheckDirty();
			DialogResult = DialogResult.OK;
		}
		/// <summary>
		/// Yes saves, which also reloads the lists. No only clears the flag and leaves the
		/// in-memory lists as they are until the next Initialize.
		/// </summary>
		private void CheckDirty()
		{
			if(bDirty)
			{
				if(MessageBox.Show("Save current associations?", "Save", MessageBoxButtons.YesNo)==DialogResult.Yes)
					Save();
				else
					bDirty = false;
			}
		}
		/// <summary>
		/// Applies the edited set without touching rows that stay. It first deletes the window's
		/// rows whose DimensionID is no longer assigned, then inserts rows for assigned dimensions
		/// not in DOrig, then reloads so that DOrig matches the database.
		/// </summary>
		private void Save()
		{
            String SQL = "delete from WindowsToDimensions where WindowID = @WindowID";
			if (Dimensions.Count > 0)
			{
				// Builds one parameter per assigned dimension. With two, the loop gives "(@D0,
				// @D1, ", and Remove drops the last two characters, ending as "not in (@D0, @D1)".
				// With none, the clause is skipped and every row for the window is deleted.
				SQL += " and DimensionID not in (";
				for (int i = 0; i < Dimensions.Count; i++)
					SQL += "@D" + i.ToString() + ", ";
				SQL = SQL.Remove(SQL.Length - 2, 2);
				SQL += ")";
			}
            using (SqlConnection con = m_AO.GetOpenBrandPPConnection())
            {
                using (SqlCommand cmd = new SqlCommand(SQL, con))
                {
                    cmd.CommandType = CommandType.Text;
                    cmd.Parameters.AddWithValue("@WindowID", iWindowID);
                    for (int i = 0; i < Dimensions.Count; i++)
                        cmd.Parameters.AddWithValue("@D" + i.ToString(), ((Dimension)Dimensions[i]).DimensionID);
                    cmd.ExecuteNonQuery();
                }

			    // New rows are always written with DefinesStandard 0.
			    SQL = "insert into WindowsToDimensions (WindowID, DefinesStandard, DimensionID) values(@WindowID,0,@DimensionID)";
			    foreach(Dimension d2 in Dimensions)
			    {
				    if(!DOrig.Contains(d2))
				    {
                        using (SqlCommand cmd = new SqlCommand(SQL, con))
                        {
                            cmd.CommandType = CommandType.Text;
                            cmd.Parameters.AddWithValue("@WindowID", iWindowID);
                            cmd.Parameters.AddWithValue("@DimensionID", d2.DimensionID);
                            cmd.ExecuteNonQuery();
                        }
				    }
			    }
            }
			bDirty = false;
			Initialize();
		}

		/// <summary>
		/// Moves everything available to the assigned list. DList is replaced with a new list only
		/// after the loop has finished reading it.
		/// </summary>
		private void butAddAll_Click(object sender, System.EventArgs e)
		{
			bDirty = true;
			foreach(Dimension d in DList)
				Dimensions.Add(d);
			DList = new ArrayList();
			DisplayLists();
			lstDimensionList.SelectedIndex = -1;
			lstDimensions.SelectedIndex = -1;
		}

		private void butAdd_Click(object sender, System.EventArgs e)
		{
			if(lstDimensionList.SelectedItems.Count > 0)
			{
				// The selected items are copied out first, so they can be reselected in the other
				// box after DisplayLists has rebuilt both boxes and the selection has been
				// cleared.
				System.Collections.Generic.List<Dimension> moveitems = new System.Collections.Generic.List<Dimension>(lstDimensionList.SelectedItems.Count);
				foreach (WeltaRiaEditor.Dimension d in lstDimensionList.SelectedItems)
				{
					Dimensions.Add(d);
					DList.Remove(d);
					moveitems.Add(d);
				}
				DisplayLists();
				bDirty = true;
				lstDimensionList.SelectedIndex = -1;
				lstDimensions.SelectedIndex = -1;
				// Reselects the moved items in the assigned box, so a following Remove moves the
				// same set back.
				foreach (WeltaRiaEditor.Dimension d2 in moveitems)
					lstDimensions.SelectedItems.Add(d2);
			}
		}

		private void butRemove_Click(object sender, System.EventArgs e)
		{
			if(lstDimensions.SelectedItems.Count > 0)
			{
				System.Collections.Generic.List<Dimension> moveitems = new System.Collections.Generic.List<Dimension>(lstDimensions.SelectedItems.Count);

				foreach (WeltaRiaEditor.Dimension d in lstDimensions.SelectedItems)
				{
					DList.Add(d);
					Dimensions.Remove(d);
					moveitems.Add(d);
				}
				DisplayLists();
				bDirty = true;
				lstDimensionList.SelectedIndex = -1;
				lstDimensions.SelectedIndex = -1;
				foreach (WeltaRiaEditor.Dimension d2 in moveitems)
					lstDimensionList.SelectedItems.Add(d2);
			}
		}

		/// <summary>
		/// Mirrors butAddAll_Click in the other direction, moving every assigned dimension back to
		/// the available list.
		/// </summary>
		private void butRemoveAll_Click(object sender, System.EventArgs e)
		{
			bDirty = true;
			foreach (WeltaRiaEditor.Dimension d in Dimensions)
				DList.Add(d);
			Dimensions = new ArrayList();
			DisplayLists();
			lstDimensionList.SelectedIndex = -1;
			lstDimensions.SelectedIndex = -1;
		}
	}
}
