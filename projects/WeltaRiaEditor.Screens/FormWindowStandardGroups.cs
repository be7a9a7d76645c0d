/*
 * Lists the standard groups stored for one window and lets the user add, edit, delete and open
 * them. Initialize fills lstGroups with StandardGroup entries read from WindowStandardGroups and
 * runs again after each change, so the list follows the database. Adding shows NewStandardGroup,
 * writes the row through AddStandardGroup and then opens FormAddWindowStandardGroup on the new ID;
 * editing opens the same form on an existing ID. The pricing-codes button collects the group's
 * linked question and dimension IDs and its product filter IDs over one connection and hands them
 * to frmWindowStandards. Deleting removes the group row together with its rows in the link tables
 * and in WindowStandards.
 */
using System;
using System.Collections;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using System.Data;
using System.Data.SqlClient;

namespace WeltaRiaEditor
{
    public class FormWindowStandardGroups : System.Windows.Forms.Form
    {
        /// <summary>
        /// In-memory copy of one WindowStandardGroups row; ToString returns Name, so the list box
        /// shows group names.
        /// </summary>
        class StandardGroup
        {
            public Guid GroupID;
            public String Name;
            public override string ToString()
            {
                return Name;
            }
        }
        #region member variables
        private EditorAppObject m_AO;
        /// <summary>
        /// Window whose groups are listed; it filters the Initialize query and is passed on to
        /// every child form.
        /// </summary>
        private int iWindowID = 0;
        /// <summary>
        /// Not used in any query here; it is only handed to FormAddWindowStandardGroup when adding
        /// or editing.
        /// </summary>
        private int iWrapID;
        private System.Windows.Forms.Button butClose;
        private System.Windows.Forms.Button butPricingCodes;
        private System.Windows.Forms.Button butDelete;
        private System.Windows.Forms.Button butEdit;
        private System.Windows.Forms.Button butAdd;
        private System.Windows.Forms.ListBox lstGroups;

        /// <summary>
        /// Required designer variable.
        /// </summary>
        private System.ComponentModel.Container components = null;
        #endregion

		/// <summary>
		/// The icon passed in becomes this form's icon and is later passed on to frmWindowStandards
		/// through this.Icon.
		/// </summary>
		public FormWindowStandardGroups(int WindowID, int WrapID, EditorAppObject oEAO, System.Drawing.Icon FormIcon)
		{
            InitializeComponent();
            this.Icon = FormIcon;
            iWindowID = WindowID;
            iWrapID = WrapID;
            m_AO = oEAO;
            Initialize();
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
		
		private void Initialize()
		{//Initializes form with all the standard groups related to the current unit.
            string sql = "select groupid, groupname from WindowStandardGroups where windowid = @WindowID order by GroupName";
            using (SqlConnection pplusConn = m_AO.GetOpenBrandPPConnection())
            using (SqlCommand cmd = new SqlCommand(sql, pplusConn))
            {//Prepares and executes SQL command
				cmd.CommandType = CommandType.Text;
				cmd.Parameters.AddWithValue("@WindowID", iWindowID);

				// Clearing first means each call replaces the list instead of appending to it;
				// groups come back ordered by name, and column 0 must hold a uniqueidentifier and
				// column 1 a string for GetGuid and GetString to succeed.
				lstGroups.Items.Clear();
                using (SqlDataReader dr = cmd.ExecuteReader())
                {
                    while (dr.Read())
                    {//While there is still another record available
                        StandardGroup oSG = new StandardGroup();
                        oSG.GroupID = dr.GetGuid(0);
                        oSG.Name = dr.GetString(1);
                        lstGroups.Items.Add(oSG);
                    }
                    dr.Close();
                }
            }
		}
		
		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(FormWindowStandardGroups));
            this.butClose = new System.Windows.Forms.Button();
            this.butPricingCodes = new System.Windows.Forms.Button();
            this.butDelete = new System.Windows.Forms.Button();
            this.butEdit = new System.Windows.Forms.Button();
            this.butAdd = new System.Windows.Forms.Button();
            this.lstGroups = new System.Windows.Forms.ListBox();
            this.SuspendLayout();
            // 
            // butClose
            // 
            resources.ApplyResources(this.butClose, "butClose");
            this.butClose.Name = "butClose";
            this.butClose.Click += new System.EventHandler(this.butClose_Click);
            // 
            // butPricingCodes
            // 
            resources.ApplyResources(this.butPricingCodes, "butPricingCodes");
            this.butPricingCodes.Name = "butPricingCodes";
            this.butPricingCodes.Click += new System.EventHandler(this.butPricingCodes_Click);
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
            // lstGroups
            // 
            resources.ApplyResources(this.lstGroups, "lstGroups");
            this.lstGroups.Name = "lstGroups";
            // 
            // FormWindowStandardGroups
            // 
            resources.ApplyResources(this, "$this");
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.butClose);
            this.Controls.Add(this.butPricingCodes);
            this.Controls.Add(this.butDelete);
            this.Controls.Add(this.butEdit);
            this.Controls.Add(this.butAdd);
            this.Controls.Add(this.lstGroups);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle;
            this.Name = "FormWindowStandardGroups";
            this.ResumeLayout(false);

		}
		#endregion

		private void butDelete_Click(object sender, System.EventArgs e)
		{//Delete current standard group
			
			// Nothing happens when no group is selected.
			if(lstGroups.SelectedItem != null)
			{

                StandardGroup oSG = (StandardGroup)lstGroups.SelectedItem;

                // Only a Yes answer deletes anything.
                DialogResult DR = MessageBox.Show("Are you sure you want to delete " + oSG.Name + "?  This will delete all standards this group contains.", "Confirm delete", MessageBoxButtons.YesNo);
				if(DR == DialogResult.Yes)
				{
                    string sql;
                    // All seven deletes share one connection and run one after another as separate
                    // statements: first the group row, then its links to questions, wrap
                    // questions, dimensions, grille pattern and grille app questions, and last its
                    // standards.
                    using (SqlConnection pplusConn = m_AO.GetOpenBrandPPConnection())
                    {//delete all relations and the standard group itself.
                        sql = "delete from WindowStandardGroups where groupid = @GroupID";
                        using (SqlCommand oSQLCommand = new SqlCommand(sql, pplusConn))
                        {
							oSQLCommand.CommandType = CommandType.Text;
							oSQLCommand.Parameters.AddWithValue("@GroupID", oSG.GroupID);
							oSQLCommand.ExecuteNonQuery();
                        }

                        sql = "delete from WindowStandardGroupToQuestion where groupid = @GroupID";
                        using (SqlCommand oSQLCommand = new SqlCommand(sql, pplusConn))
                        {
							oSQLCommand.CommandType = CommandType.Text;
							oSQLCommand.Parameters.AddWithValue("@GroupID", oSG.GroupID);
							oSQLCommand.ExecuteNonQuery();
                        }

                        sql = "delete from WindowStandardGroupToWrapQuestion where groupid = @GroupID";
                        using (SqlCommand oSQLCommand = new SqlCommand(sql, pplusConn))
                        {
							oSQLCommand.CommandType = CommandType.Text;
							oSQLCommand.Parameters.AddWithValue("@GroupID", oSG.GroupID);
							oSQLCommand.ExecuteNonQuery();
                        }

                        sql = "delete from WindowStandardGroupToDimension where groupid = @GroupID";
                        using (SqlCommand oSQLCommand = new SqlCommand(sql, pplusConn))
                        {
							oSQLCommand.CommandType = CommandType.Text;
							oSQLCommand.Parameters.AddWithValue("@GroupID", oSG.GroupID);
							oSQLCommand.ExecuteNonQuery();
						}

                        sql = "delete from WindowStandardGroupToGPQuestion where groupid = @GroupID";
                        using (SqlCommand oSQLCommand = new SqlCommand(sql, pplusConn))
                        {
							oSQLCommand.CommandType = CommandType.Text;
							oSQLCommand.Parameters.AddWithValue("@GroupID", oSG.GroupID);
							oSQLCommand.ExecuteNonQuery();
                        }

                        sql = "delete from WindowStandardGroupToGAQuestion where groupid = @GroupID";
                        using (SqlCommand oSQLCommand = new SqlCommand(sql, pplusConn))
                        {
							oSQLCommand.CommandType = CommandType.Text;
							oSQLCommand.Parameters.AddWithValue("@GroupID", oSG.GroupID);
							oSQLCommand.ExecuteNonQuery();
                        }

                        sql = "delete from WindowStandards where groupid = @GroupID";
                        using (SqlCommand oSQLCommand = new SqlCommand(sql, pplusConn))
                        {
							oSQLCommand.CommandType = CommandType.Text;
							oSQLCommand.Parameters.AddWithValue("@GroupID", oSG.GroupID);
							oSQLCommand.ExecuteNonQuery();
                        }
                    }

                    // Reloads the list so the deleted group disappears; the selection is lost
                    // because the list is cleared.
                    Initialize();
				}
			}
		}

		private void butPricingCodes_Click(object sender, System.EventArgs e)
		{
			//Show All Standards for the current group.
			
			if(lstGroups.SelectedItem != null)
			{
                StandardGroup oSG = (StandardGroup)lstGroups.SelectedItem;

                // Receives Guids from five link tables in this order: questions, dimensions,
                // wrapping, grille app questions, grille pattern questions. Each query is distinct
                // within its own table only, so a Guid linked in two tables appears twice.
                ArrayList oList = new ArrayList();
				// -1 stands for no value; GetIDs overwrites only those whose column is not NULL,
				// which matches how AddStandardGroup stores -1 as NULL.
				int iSeries = -1;
				int iProductType = -1;
				int iShape = -1;
				int iBaseProductType = -1;
				int iProductConfigID = -1;
            
                using (SqlConnection pplusConn = m_AO.GetOpenBrandPPConnection())
                {
                    oList.AddRange(GetQuestions(oSG.GroupID, pplusConn));
                    oList.AddRange(GetDimensions(oSG.GroupID, pplusConn));
                    oList.AddRange(GetWrapping(oSG.GroupID, pplusConn));
                    oList.AddRange(GetGrilleAppQuestions(oSG.GroupID, pplusConn));
                    oList.AddRange(GetGrillePatternQuestions(oSG.GroupID, pplusConn));
                    GetIDs(oSG.GroupID, ref iSeries, ref iProductType, ref iShape, ref iBaseProductType, ref iProductConfigID, pplusConn);
                }

				// Shown modally and disposed once closed; the group list is not reloaded
				// afterwards.
				frmWindowStandards oFWSTD = new frmWindowStandards(iWindowID, iSeries, iProductType, iShape, iBaseProductType, iProductConfigID, m_AO, oSG.GroupID, oList, this.Icon);
				oFWSTD.ShowDialog(this);
				oFWSTD.Dispose();
			}
		}

        /// <summary>
        /// Each of the five Get methods runs a distinct select on one link table for the group and
        /// returns the IDs as Guid values in an ArrayList, empty when the group has no links; the
        /// connection passed in must already be open.
        /// </summary>
        private ArrayList GetGrilleAppQuestions(System.Guid GroupID, System.Data.SqlClient.SqlConnection pplusConn)
        {
            ArrayList oList = new ArrayList();
            using (System.Data.SqlClient.SqlCommand cmd = new System.Data.SqlClient.SqlCommand("select distinct questionid from WindowStandardGroupToGAQuestion where GroupID = @GroupID", pplusConn))
            {
                cmd.Parameters.AddWithValue("@GroupID", GroupID);
                using (System.Data.SqlClient.SqlDataReader dr = cmd.ExecuteReader())
                {
                    while (dr.Read())
                    {
                        oList.Add(dr.GetGuid(0));
                    }
                    dr.Close();
                }
            }
            return oList;
        }

        /// <summary>
        /// Same pattern as the other Get methods, reading DimensionID from the dimension link
        /// table.
        /// </summary>
        private ArrayList GetDimensions(System.Guid GroupID, System.Data.SqlClient.SqlConnection pplusConn)
        {
            ArrayList oList = new ArrayList();
            using (System.Data.SqlClient.SqlCommand cmd = new System.Data.SqlClient.SqlCommand("select distinct DimensionID from WindowStandardGroupToDimension where GroupID = @GroupID", pplusConn))
            {
                cmd.Parameters.AddWithValue("@GroupID", GroupID);
                using (System.Data.SqlClient.SqlDataReader dr = cmd.ExecuteReader())
                {
                    while (dr.Read())
                    {
                        oList.Add(dr.GetGuid(0));
                    }
                    dr.Close();
                }
            }
            return oList;
        }

        /// <summary>
        /// Same pattern, reading questionid from the question link table.
        /// </summary>
        private ArrayList GetQuestions(System.Guid GroupID, System.Data.SqlClient.SqlConnection pplusConn)
        {
            ArrayList oList = new ArrayList();
            using (System.Data.SqlClient.SqlCommand cmd = new System.Data.SqlClient.SqlCommand("select distinct questionid from WindowStandardGroupToQuestion where GroupID = @GroupID", pplusConn))
            {
                cmd.Parameters.AddWithValue("@GroupID", GroupID);
                using (System.Data.SqlClient.SqlDataReader dr = cmd.ExecuteReader())
                {
                    while (dr.Read())
                    {
                        oList.Add(dr.GetGuid(0));
                    }
                    dr.Close();
                }
            }
            return oList;
        }

        /// <summary>
        /// Same pattern, reading questionid from the wrap question link table.
        /// </summary>
        private ArrayList GetWrapping(System.Guid GroupID, System.Data.SqlClient.SqlConnection pplusConn)
        {
            ArrayList oList = new ArrayList();
            using (System.Data.SqlClient.SqlCommand cmd = new System.Data.SqlClient.SqlCommand("select distinct questionid from WindowStandardGroupToWrapQuestion where GroupID = @GroupID", pplusConn))
            {
                cmd.Parameters.AddWithValue("@GroupID", GroupID);
                using (System.Data.SqlClient.SqlDataReader dr = cmd.ExecuteReader())
                {
                    while (dr.Read())
                    {
                        oList.Add(dr.GetGuid(0));
                    }
                    dr.Close();
                }
            }
            return oList;
        }

        /// <summary>
        /// Same pattern, reading questionid from the grille pattern link table.
        /// </summary>
        private ArrayList GetGrillePatternQuestions(System.Guid GroupID, System.Data.SqlClient.SqlConnection pplusConn)
        {
            ArrayList oList = new ArrayList();
            using (System.Data.SqlClient.SqlCommand cmd = new System.Data.SqlClient.SqlCommand("select distinct questionid from WindowStandardGroupToGPQuestion where GroupID = @GroupID", pplusConn))
            {
                cmd.Parameters.AddWithValue("@GroupID", GroupID);
                using (System.Data.SqlClient.SqlDataReader dr = cmd.ExecuteReader())
                {
                    while (dr.Read())
                    {
                        oList.Add(dr.GetGuid(0));
                    }
                    dr.Close();
                }
            }
            return oList;
        }

        /// <summary>
        /// Reads columns 3 to 7 of SELECT * by position, so it depends on the table keeping series,
        /// product type, shape, base product type and product config in that order. If no row
        /// matches, the ref values keep what the caller passed; if several rows matched, the last
        /// row wins for each non-NULL column.
        /// </summary>
        private void GetIDs(System.Guid GroupID, ref int SeriesID, ref int ProductTypeID, ref int ShapeID, ref int BaseProductTypeID, ref int ProductConfigID, System.Data.SqlClient.SqlConnection pplusConn)
        {
            using (System.Data.SqlClient.SqlCommand cmd = new System.Data.SqlClient.SqlCommand("SELECT * FROM WindowStandardGroups WHERE WindowStandardGroups.GroupID = @GroupID", pplusConn))
            {
                cmd.Parameters.AddWithValue("@GroupID", GroupID);
                using (System.Data.SqlClient.SqlDataReader dr = cmd.ExecuteReader())
                {
                    while (dr.Read())
                    {
                        if (!dr.IsDBNull(3))
                        {
                            SeriesID = dr.GetInt32(3);
                        }
                        if (!dr.IsDBNull(4))
                        {
                            ProductTypeID = dr.GetInt32(4);
                        }
                        if (!dr.IsDBNull(5))
                        {
                            ShapeID = dr.GetInt32(5);
                        }
                        if (!dr.IsDBNull(6))
                        {
                            BaseProductTypeID = dr.GetInt32(6);
                        }
                        if (!dr.IsDBNull(7))
                        {
                            ProductConfigID = dr.GetInt32(7);
                        }
                    }
                    dr.Close();
                }
            }

        }

        private void butAdd_Click(object sender, System.EventArgs e)
		{
            // The dialog is disposed below whether or not the user confirmed it.
            NewStandardGroup oNSG = new NewStandardGroup(m_AO); //new standard group form instance

			if(oNSG.ShowDialog(this) == DialogResult.OK)
			{//Add new standard group
                // The group row is written before the rules form opens, so that form receives a
                // GroupID that already exists in the table.
                System.Guid oGuid = AddStandardGroup(oNSG);
                //open FormAddWindowStandardGroup to configure rules.
				FormAddWindowStandardGroup oAWSG = new FormAddWindowStandardGroup(iWindowID, m_AO, oGuid, oNSG.StandardName, iWrapID);
				oAWSG.ShowDialog(this);
				oAWSG.Dispose();
			}
			oNSG.Dispose();
			// Runs whether or not the dialog was confirmed, so the list also refreshes after a
			// cancel.
			Initialize();
		}
		
		/// <summary>
		/// Creates a new Guid for the group, saves one WindowStandardGroups row for it through a
		/// DataAdapter, and returns that Guid for the caller to pass to the rules form.
		/// </summary>
		private System.Guid AddStandardGroup(NewStandardGroup oNSG)
		{
			string sql;
            System.Guid oGuid;

			oGuid=System.Guid.NewGuid();			
			bool Edit=false;
			
			sql = "select * from WindowStandardGroups where groupid = @GroupID";
            using (System.Data.SqlClient.SqlConnection pplusConn = m_AO.GetOpenBrandPPConnection())
            using (System.Data.SqlClient.SqlCommand cmd = new System.Data.SqlClient.SqlCommand(sql,pplusConn))
            {
                cmd.CommandType = System.Data.CommandType.Text;
                cmd.Parameters.AddWithValue("@GroupID", System.Guid.Empty);

                // The select serves two roles: Fill brings in the table's column schema for
                // NewRow, and SqlCommandBuilder derives the INSERT and UPDATE commands that
                // da.Update uses from it.
                System.Data.SqlClient.SqlDataAdapter da = new System.Data.SqlClient.SqlDataAdapter(cmd);                    
                System.Data.SqlClient.SqlCommandBuilder cb = new System.Data.SqlClient.SqlCommandBuilder(da);  
                System.Data.DataSet dataset1 = new System.Data.DataSet();
                da.Fill(dataset1,"WindowStandardGroups");	
                System.Data.DataRow row;
                // If the select returned a row, that first row is overwritten with the new values
                // and Update sends an UPDATE for it; otherwise a new row is filled in and Update
                // sends an INSERT.
                if(dataset1.Tables[0].Rows.Count>0)
                {
                    row = dataset1.Tables[0].Rows[0];
                    Edit=true;
                }
                else
                {
                    row = dataset1.Tables[0].NewRow(); 
                }
                    row["GroupID"] = oGuid;
                    row["WindowID"] = iWindowID;					
                    row["GroupName"] = oNSG.StandardName;
                    // A value of -1 from NewStandardGroup is stored as NULL, and GetIDs turns NULL
                    // back into -1 on reading. Example: SeriesID -1 writes NULL, while SeriesID 12
                    // writes 12.
                    if(oNSG.SeriesID == -1)
                    {
                        row["SeriesID"]=System.DBNull.Value;
                    }
                    else
                        row["SeriesID"] = oNSG.SeriesID;

                    if(oNSG.ProductTypeID == -1)
                    {
                        row["ProductTypeID"]=System.DBNull.Value;
                    }
                    else
                        row["ProductTypeID"] = oNSG.ProductTypeID;
                    if(oNSG.ShapeID == -1)
                    {
                        row["ShapeID"]=System.DBNull.Value;
                    }
                    else
                        row["ShapeID"] = oNSG.ShapeID;
                    if(oNSG.BaseProductTypeID == -1)
                    {
                        row["BaseProductTypeID"]=System.DBNull.Value;
                    }
                    else
                        row["BaseProductTypeID"] = oNSG.BaseProductTypeID;
                    if(oNSG.ProductConfigID == -1)
                    {
                        row["ProductConfigID"]=System.DBNull.Value;
                    }
                    else
                        row["ProductConfigID"] = oNSG.ProductConfigID;

                // Only a new row has to be added to the table; a reused row is already in it and
                // is tracked as modified.
                if (Edit==false)
                {
                    dataset1.Tables[0].Rows.Add(row);
                }
                da.Update(dataset1,"WindowStandardGroups");	                
            }
			return oGuid;
		}

		private void butEdit_Click(object sender, System.EventArgs e)
		{//Edit standard group
			if(lstGroups.SelectedItem != null)
			{
                StandardGroup oSG = (StandardGroup)lstGroups.SelectedItem;
                // Passes the existing GroupID and name so the form works on this group; the list
                // is reloaded afterwards to show any changes made there.
                FormAddWindowStandardGroup oAWSG = new FormAddWindowStandardGroup(iWindowID, m_AO, oSG.GroupID, oSG.Name, this.iWrapID);
				oAWSG.ShowDialog(this);
				oAWSG.Dispose();
				Initialize();
			}
		}

		private void butClose_Click(object sender, System.EventArgs e)
		{
			// Closes with OK; nothing is left to save here because every action has already
			// written to the database.
			this.DialogResult = DialogResult.OK;
		}
	}
}
