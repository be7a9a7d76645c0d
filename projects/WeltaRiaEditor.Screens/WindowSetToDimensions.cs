/*
 * Edits which dimensions are linked to one window set in the WindowSetsToDimensions table.
 * Initialize reads every dimension and then the linked ones over one connection. It keeps the
 * linked ones in Dimensions, a snapshot of them in DOrig and the rest in DList, and DisplayLists
 * mirrors both ArrayLists into the two list boxes. The add and remove buttons only move items
 * between the ArrayLists and set bDirty, so nothing reaches the database until Save deletes
 * unlinked rows, inserts new ones and reloads. CheckDirty offers that save before an editor dialog
 * opens or the form closes.
 */
using System;
using System.Collections;
using System.ComponentModel;
using System.Data;
using System.Drawing;
using System.Windows.Forms;
using System.Data.SqlClient;


namespace WeltaRiaEditor
{
	/// <summary>
	/// Summary description for WindowSetToDimensions.
	/// </summary>
	public class WindowSetToDimensions : Form
	{
		private int iWindowSetID;
		private EditorAppObject m_AO;
		/// <summary>
		/// DList holds dimensions not linked to the window set, Dimensions those linked now, and
		/// DOrig those linked at the last load; Save compares Dimensions with DOrig to find rows to
		/// insert.
		/// </summary>
		private ArrayList DList, Dimensions, DOrig;
		/// <summary>
		/// Set by every move between the lists; cleared by Save or by answering No in CheckDirty.
		/// </summary>
		private bool bDirty;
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
		/// Required designer variable.
		/// </summary>
		private System.ComponentModel.Container components = null;

		public WindowSetToDimensions(int WindowSetID, EditorAppObject AO)
		{
			//
			// Required for Windows Form Designer support
			//
			InitializeComponent();
            
			iWindowSetID = WindowSetID;
			m_AO = AO;

            if (m_AO != null)
            {
                if (m_AO.AppIcon != null)
                {
                    this.Icon = m_AO.AppIcon;
                }
            }
            // Initialize queries with iWindowSetID and m_AO, so both must be assigned first;
            // bDirty is cleared afterwards because loading is not a user change.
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
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(WindowSetToDimensions));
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
			// WindowSetToDimensions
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
			this.Name = "WindowSetToDimensions";
			this.ShowInTaskbar = false;
			this.panel1.ResumeLayout(false);
			this.ResumeLayout(false);
			this.PerformLayout();
		}
		#endregion

		private void Initialize()
		{
			lstDimensionList.Items.Clear();
			lstDimensions.Items.Clear();

			// Fresh lists on every call, so a reload after Save drops the moves made before it.
			DList = new ArrayList();
			DOrig = new ArrayList();
			Dimensions = new ArrayList();

            string sSQL = "select DimensionID, DisplayName from Dimensions order by DisplayName";
			
			Dimension item;
            using (SqlConnection sqlConn = m_AO.GetOpenBrandPPConnection())
            {
                using (SqlCommand sqlCmd = new SqlCommand(sSQL, sqlConn))
                {
                    sqlCmd.CommandType = CommandType.Text;
                    using (SqlDataReader r = sqlCmd.ExecuteReader())
                    {
                        while (r.Read())
                        {
                            item = new Dimension();
                            item.DimensionID = r.GetGuid(0);
                            item.dname = r.GetString(1);
                            DList.Add(item);
                        }
                    }
                }

                // The open connection is reused; the first reader is already disposed here, as a
                // SqlConnection by default allows only one open reader at a time.
                sSQL = "select WindowSetsToDimensions.DimensionID, Dimensions.DisplayName from WindowSetsToDimensions inner join Dimensions on WindowSetsToDimensions.DimensionID = Dimensions.DimensionID where WindowSetsToDimensions.WindowSetID = @WindowSetID order by Dimensions.DisplayName";
                using (SqlCommand sqlCmd2 = new SqlCommand(sSQL, sqlConn))
                {
                    sqlCmd2.CommandType = CommandType.Text;
                    sqlCmd2.Parameters.AddWithValue("@WindowSetID", iWindowSetID);
                    using (SqlDataReader r = sqlCmd2.ExecuteReader())
                    {
                        while (r.Read())
                        {
                            item = new Dimension();
                            item.DimensionID = r.GetGuid(0);
                            item.dname = r.GetString(1);
                            Dimensions.Add(item);
                            // The same object goes into Dimensions and DOrig, so DOrig.Contains in
                            // Save finds every dimension that was linked at load time.
                            DOrig.Add(item);
                        }
                    }
                }
            }//USING

			// Keeps a dimension from showing in both lists; the match goes through Dimension's
			// Equals, since these items are separate objects from those read by the first query.
			foreach (Dimension d in Dimensions)
				DList.Remove(d);

			DisplayLists();
		}

		private void DisplayLists()
		{
			lstDimensionList.Items.Clear();
			lstDimensionList.BeginUpdate();
			// The list boxes hold the Dimension objects themselves, shown in their string form,
			// which is why the handlers can cast the selected items back.
			foreach (Dimension t in DList)
				lstDimensionList.Items.Add(t);
			lstDimensionList.EndUpdate();

			lstDimensions.Items.Clear();
			lstDimensions.BeginUpdate();
			foreach (Dimension t in Dimensions)
				lstDimensions.Items.Add(t);
			lstDimensions.EndUpdate();
		}

		private void butEditDim_Click(object sender, System.EventArgs e)
		{
			// Pending moves are offered for saving before the dimension editor opens. The selection
			// is read first, as saving reloads both lists and clears it.
			object selected = lstDimensions.SelectedItem;
			CheckDirty();
			if (selected != null)
			{
				Dimension item = (Dimension)selected;
				frmDimensionQsToAs f = new frmDimensionQsToAs(item, iWindowSetID, m_AO);
				f.ShowDialog(this);
			}//if
		}

		private void butAddDim_Click(object sender, System.EventArgs e)
		{
			CheckDirty();
			Dimension item = new Dimension();
			item.DimensionID = Guid.Empty;
			frmDimensionQsToAs f = new frmDimensionQsToAs(item, iWindowSetID, m_AO);
			f.ShowDialog(this);
		}

		private void butSave_Click(object sender, System.EventArgs e)
		{
			Save();
		}

		private void butCancel_Click(object sender, System.EventArgs e)
		{
			CheckDirty();
			DialogResult = DialogResult.OK;
		}

		private void CheckDirty()
		{
			if (bDirty)
			{
				// Answering No clears the flag without reverting the lists, so the unsaved moves
				// stay on screen and are not prompted for again until another move.
				DialogResult dr = MessageBox.Show("Save current associations?", "Save", MessageBoxButtons.YesNo);
				if (dr == DialogResult.Yes)
					Save();
				else
					bDirty = false;
			}//if
		}

		private void Save()
		{
			// With three linked dimensions this becomes "... and DimensionID not in (@Dim0, @Dim1,
			// @Dim2)", the loop leaving a trailing ", " that Remove cuts off; with none linked the
			// condition is skipped and every row for the window set is deleted.
			string sSQL = "delete from WindowSetsToDimensions where WindowSetID = @WindowSetID";
			if (Dimensions.Count > 0)
			{
				sSQL += " and DimensionID not in (";
				for (int n = 0; n < Dimensions.Count; n++)
					sSQL += "@Dim" + n.ToString() + ", ";
				sSQL = sSQL.Remove(sSQL.Length - 2, 2);
				sSQL += ")";
			}//if
			using (SqlConnection sqlConn = m_AO.GetOpenBrandPPConnection())
            {
                using (SqlCommand sqlCmd = new SqlCommand(sSQL, sqlConn))
                {
                    sqlCmd.CommandType = CommandType.Text;
                    sqlCmd.Parameters.AddWithValue("@WindowSetID", iWindowSetID);
                    for (int n = 0; n < Dimensions.Count; n++)
                        sqlCmd.Parameters.AddWithValue("@Dim" + n.ToString(), ((Dimension)Dimensions[n]).DimensionID);
                    int i = sqlCmd.ExecuteNonQuery();
                }

                sSQL = "insert into WindowSetsToDimensions (WindowSetID, DimensionID) values(@WindowSetID, @DimensionID)";
                foreach (Dimension d in Dimensions)
                {
                    // Rows linked at load time were kept by the delete, so only dimensions moved
                    // in since then are inserted.
                    if (!DOrig.Contains(d))
                    {
                        using (SqlCommand sqlCmd = new SqlCommand(sSQL, sqlConn))
                        {
                            sqlCmd.CommandType = CommandType.Text;
                            sqlCmd.Parameters.AddWithValue("@WindowSetID", iWindowSetID);
                            sqlCmd.Parameters.AddWithValue("@DimensionID", d.DimensionID);
                            int i = sqlCmd.ExecuteNonQuery();
                        }
                    }//if
                }//foreach
            }
			bDirty = false;
			// Reloading rebuilds DOrig from the saved state and puts both lists back in
			// DisplayName order.
			Initialize();
		}

		private void butAddAll_Click(object sender, System.EventArgs e)
		{
			bDirty = true;
			foreach (Dimension d in DList)
				Dimensions.Add(d);
			// Replaced rather than cleared; Dimensions already holds references to the moved
			// items.
			DList = new ArrayList();
			DisplayLists();
			lstDimensionList.SelectedIndex = -1;
			lstDimensions.SelectedIndex = -1;
		}

		private void butAdd_Click(object sender, System.EventArgs e)
		{
			if (lstDimensionList.SelectedItems.Count > 0)
			{
				// The moved items are remembered because DisplayLists clears the list boxes and
				// their selection; they are selected again in the target list afterwards.
				System.Collections.Generic.List<Dimension> selectedItems = new System.Collections.Generic.List<Dimension>(lstDimensionList.SelectedItems.Count);
				foreach (Dimension d in lstDimensionList.SelectedItems)
				{
					// Moved items are appended, so Dimensions is out of name order until the next
					// reload.
					Dimensions.Add(d);
					DList.Remove(d);
					selectedItems.Add(d);
				}
				DisplayLists();
				bDirty = true;
				lstDimensionList.SelectedIndex = -1;
				lstDimensions.SelectedIndex = -1;
				foreach (Dimension newItem in selectedItems)
				{
					lstDimensions.SelectedItems.Add(newItem);
				}
			}
		}

		private void butRemove_Click(object sender, System.EventArgs e)
		{
			if (lstDimensions.SelectedItems.Count > 0)
			{
				// Mirrors butAdd_Click in the other direction, reselecting the moved items in the
				// available list.
				System.Collections.Generic.List<Dimension> selectedItems = new System.Collections.Generic.List<Dimension>(lstDimensions.SelectedItems.Count);
				foreach (Dimension d in lstDimensions.SelectedItems)
				{
					DList.Add(d);
					Dimensions.Remove(d);
					selectedItems.Add(d);
				}
				DisplayLists();
				bDirty = true;
				lstDimensionList.SelectedIndex = -1;
				lstDimensions.SelectedIndex = -1;
				foreach (Dimension newItem in selectedItems)
				{
					lstDimensionList.SelectedItems.Add(newItem);
				}
			}
		}

		private void butRemoveAll_Click(object sender, System.EventArgs e)
		{
			bDirty = true;
			foreach (Dimension d in Dimensions)
				DList.Add(d);
			// Replaced rather than cleared, for the same reason as DList in butAddAll_Click.
			Dimensions = new ArrayList();
			DisplayLists();
			lstDimensionList.SelectedIndex = -1;
			lstDimensions.SelectedIndex = -1;
		}
	}//class
}//namespace
