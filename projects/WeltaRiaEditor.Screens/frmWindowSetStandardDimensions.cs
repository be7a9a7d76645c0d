/*
 * Shows the dimensions linked to a window set as a checked list, with each dimension ticked when
 * it is already linked to the given standard group. On OK, the group's rows in
 * WindowSetStandardGroupToDimension are deleted and one row per checked dimension is inserted, all
 * inside one transaction. OnItemChecked copies each check change into the item's CheckBoxTag, and
 * the save reads those tags rather than the control's checked state.
 */
using System;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;
using System.Data.SqlClient;
using System.Data;
using TormeVex;
namespace WeltaRiaEditor
{
	public class frmWindowSetStandardDimensions : System.Windows.Forms.Form
	{

		private int iWindowSetID;
		/// <summary>
		/// Provides the connections for every query here.
		/// </summary>
		private WeltaRiaEditor.EditorAppObject _appObject;
		/// <summary>
		/// Standard group whose dimension links are shown and rewritten.
		/// </summary>
		private Guid gGroupID;		
		private System.Windows.Forms.Button butCancel;
		private System.Windows.Forms.Button butOK;
		private System.Windows.Forms.CheckedListBox checkedListBox1;
		/// <summary>
		/// Required designer variable.
		/// </summary>
		private System.ComponentModel.Container components = null;

		/// <summary>
		/// List item for the checked list box; csChecked mirrors the box state through
		/// OnItemChecked and is the value the save reads.
		/// </summary>
		private class CheckBoxTag
		{			
			public CheckBoxEnum cbType;
			public Guid gID;
			public string sDisplayText;
			public CheckState csChecked;
			/// <summary>
			/// Supplies the text the list box displays.
			/// </summary>
			public override string ToString()
			{
				return sDisplayText;
			}
		}

		private enum CheckBoxEnum
		{
			Question,
			Dimension
		}

		public frmWindowSetStandardDimensions(int WSID, WeltaRiaEditor.EditorAppObject appObject, Guid GroupID)
		{
			//
			// Required for Windows Form Designer support
			//
			InitializeComponent();
			iWindowSetID = WSID;
			_appObject = appObject;
			gGroupID = GroupID;
			Initialize();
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
			ComponentResourceManager resources = new ComponentResourceManager(typeof(frmWindowSetStandardDimensions));
			this.butCancel = new System.Windows.Forms.Button();
			this.butOK = new System.Windows.Forms.Button();
			this.checkedListBox1 = new System.Windows.Forms.CheckedListBox();
			this.SuspendLayout();
			// 
			// butCancel
			// 
            resources.ApplyResources(this.butCancel, "butCancel");
			this.butCancel.Name = "butCancel";
			this.butCancel.Click += new System.EventHandler(this.butCancel_Click);
			// 
			// butOK
			// 
            resources.ApplyResources(this.butOK, "butOK");
			this.butOK.Name = "butOK";
			this.butOK.Click += new System.EventHandler(this.butOK_Click);
			// 
			// checkedListBox1
			// 
            resources.ApplyResources(this.checkedListBox1, "checkedListBox1");
			this.checkedListBox1.Name = "checkedListBox1";
			this.checkedListBox1.ItemCheck += new System.Windows.Forms.ItemCheckEventHandler(this.OnItemChecked);
			// 
			// frmWindowSetStandardDimensions
			// 
            resources.ApplyResources(this, "$this");
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
			this.Controls.Add(this.butCancel);
			this.Controls.Add(this.butOK);
			this.Controls.Add(this.checkedListBox1);
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle;
			this.MaximizeBox = false;
			this.Name = "frmWindowSetStandardDimensions";
			this.ResumeLayout(false);
		}
		#endregion

		/// <summary>
		/// Adds one entry per linked dimension, sorted by display name. An empty result leaves the
		/// list blank.
		/// </summary>
		private void Initialize()
		{
			String SqlString = "select WindowSetsToDimensions.DimensionID as DimensionID, Dimensions.DisplayName as DisplayName from WindowSetsToDimensions inner join Dimensions on Dimensions.DimensionID = WindowSetsToDimensions.DimensionID where WindowSetsToDimensions.WindowSetID = @WindowSetID order by Dimensions.DisplayName";
			SqlDataAdapter pplusAdap;
			DataSet pplusDS;						
			using (SqlConnection pplusConn = _appObject.GetOpenBrandPPConnection())			
			{
				using (SqlCommand pplusCmd = new SqlCommand(SqlString, pplusConn))
				{
					pplusCmd.CommandType = System.Data.CommandType.Text;
					pplusCmd.Parameters.AddWithValue("@WindowSetID", iWindowSetID);
					pplusAdap = new SqlDataAdapter(pplusCmd);
					pplusDS = new DataSet();
					// Fill reads all rows before returning, so the connection is free for the
					// per-dimension status queries below.
					pplusAdap.Fill(pplusDS, "Dimensions");
				}
			
				if (pplusDS.Tables[0].Rows.Count > 0) 
				{
					CheckBoxTag cBag;
					foreach (DataRow row in pplusDS.Tables[0].Rows)
					{							
						cBag = new CheckBoxTag();
						cBag.cbType = CheckBoxEnum.Dimension;
						// Each dimension costs one extra query to learn whether the group already
						// has it.
						cBag.csChecked = GetDimensionStatus((Guid)row["DimensionID"], pplusConn);
						cBag.gID = (Guid)row["DimensionID"];
						cBag.sDisplayText = (string)row["DisplayName"];
						checkedListBox1.Items.Add(cBag,cBag.csChecked);
					}
				}
			}
		}

		private bool SaveStandardQuestions()
		{
			using (SqlConnection pplusConn = _appObject.GetOpenBrandPPConnection())
			{
				using (SqlTransaction pplusTx = pplusConn.BeginTransaction())
				{
					// Delete-then-reinsert replaces the group's whole set. For example, checking A
					// and C removes every old row and writes exactly those two.
					DeleteDimensionStandardQuestions(gGroupID, pplusConn, pplusTx);
					// Save checked dimensions
					foreach (CheckBoxTag cBag in checkedListBox1.Items)
					{
						if (cBag.csChecked == CheckState.Checked && cBag.cbType == CheckBoxEnum.Dimension) 
						{
							// add dimension.
							AddDimension(cBag.gID, gGroupID, pplusConn, pplusTx);
						}					
					}
					// An exception before this line leaves the transaction uncommitted, and
					// disposing it rolls back the delete and inserts together.
					pplusTx.Commit();
				}
			}
			return true;
		}

		/// <summary>
		/// Inserts one link row through a DataSet and command builder on the caller's transaction.
		/// </summary>
		private void AddDimension(Guid DimensionID, Guid GroupID, SqlConnection pplusConn, SqlTransaction pplusTx)
		{
			SqlDataAdapter pplusAdap;
			DataSet pplusDS;

			Guid noGuid = Guid.Empty;
			using (SqlCommand pplusCmd = new SqlCommand("select * from WindowSetStandardGroupToDimension where groupid = @GroupID", pplusConn))
			{
				pplusCmd.CommandType = System.Data.CommandType.Text;
				pplusCmd.Parameters.AddWithValue("@GroupID", noGuid);
				// SqlClient refuses commands on a connection with a pending local transaction
				// unless the command is enlisted in it.
				pplusCmd.Transaction = pplusTx;
				pplusAdap = new SqlDataAdapter(pplusCmd);			
				// Derives the INSERT command from the select's table and columns.
				SqlCommandBuilder cb = new SqlCommandBuilder(pplusAdap);
				pplusDS = new DataSet();
				pplusAdap.Fill(pplusDS, "WindowSetStandardGroupToDimension");
				// new row
				DataRow myRow;
				myRow = pplusDS.Tables[0].NewRow();
				myRow["GroupID"] = GroupID;
				myRow["DimensionID"] = DimensionID;
				pplusDS.Tables[0].Rows.Add(myRow);
				// Sends the INSERT for the single added row.
				pplusAdap.Update(pplusDS, "WindowSetStandardGroupToDimension");
			}
		}

        private void DeleteDimensionStandardQuestions(Guid GroupID, SqlConnection pplusConn, SqlTransaction pplusTx)
		{       
			String sqlString = "delete from WindowSetStandardGroupToDimension where groupid = @GroupID";
			using (SqlCommand pplusCmd = new SqlCommand(sqlString, pplusConn))
			{
				pplusCmd.Parameters.AddWithValue("@GroupID", gGroupID);
				pplusCmd.Transaction = pplusTx;
				pplusCmd.ExecuteNonQuery();
			}
		}
		/// <summary>
		/// ItemCheck fires before the box changes state, so the new state is read from e.NewValue
		/// and stored on the selected item's tag.
		/// </summary>
		private void OnItemChecked(object sender, System.Windows.Forms.ItemCheckEventArgs e)
		{
			if (checkedListBox1.SelectedItem != null) 
			{
				CheckBoxTag cBag = (CheckBoxTag)checkedListBox1.SelectedItem;
				cBag.csChecked = e.NewValue;
			}
		}		
		private void butOK_Click(object sender, System.EventArgs e)
		{
			if (SaveStandardQuestions())
			{
				this.DialogResult = DialogResult.OK;
			}
			else
			{
				ZALDETIABox.Show("Error saving questions.  Please try again.", "Error");
			}
		}

		private void butCancel_Click(object sender, System.EventArgs e)
		{
			this.DialogResult = DialogResult.Cancel;
		}

		/// <summary>
		/// Returns Checked when a link row for this group and dimension exists, and Unchecked
		/// otherwise.
		/// </summary>
		private CheckState GetDimensionStatus(Guid DimensionID, SqlConnection pplusConn)
		{
			CheckState retVal = CheckState.Unchecked;

			using (SqlCommand pplusCmd = new SqlCommand("select Dimensionid from WindowSetStandardGroupToDimension where groupid = @GroupID " +
				"and dimensionid = @DimensionID", pplusConn)) 
			{
				pplusCmd.Parameters.AddWithValue("@GroupID", gGroupID);
				pplusCmd.Parameters.AddWithValue("@DimensionID", DimensionID);
				using (SqlDataReader pplusRdr = pplusCmd.ExecuteReader()) 
				{
					if (pplusRdr.Read()) 
					{
						retVal = CheckState.Checked;
					}
					pplusRdr.Close();
				}
			}
			return retVal;
		}
	}
}
