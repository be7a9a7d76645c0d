/*
 * Lets the user pick an attribute group, optionally filter its Attributes rows by substring on
 * Attr1 to Attr3, and copy them into WindowsToWindowSets. The WSID is parsed from whichever
 * attribute column is chosen and the WID from AttrValue. Initialize must run after construction so
 * the group map and combo are filled before btnGo_Click looks them up. On Go, the attributes are
 * read and parsed into an in-memory map first; then the destination is optionally cleared,
 * existing WSID rows are updated or new ones added, and the matched attribute rows are optionally
 * deleted, all on one open connection.
 */
using System;
using System.Data;
using System.Data.SqlClient;
using System.Windows.Forms;
using System.Collections;

namespace WeltaRiaEditor
{
    public partial class frmPopulateWSIDToWIDFromAttr : Form
    {
        /// <summary>
        /// Source of the open connections used by LoadData and btnGo_Click; stays null until
        /// Initialize is called.
        /// </summary>
        private EditorAppObject _appObject = null;
        /// <summary>
        /// Maps each group name shown in cboGroups back to its GroupID, so the combo can hold plain
        /// names.
        /// </summary>
        private Hashtable m_oNameToGroupID;

        public frmPopulateWSIDToWIDFromAttr()
        {
            InitializeComponent();
        }
        /// <summary>
        /// Must be called before the form is used, because btnGo_Click reads both fields set here.
        /// </summary>
        public void Initialize(EditorAppObject appObject)
        {
            _appObject = appObject;
            m_oNameToGroupID = new Hashtable();
            LoadData();
        }

        private void LoadData()
        {
            string sSQL = "Select * from AttributesGroup Order By GroupID";
            using (SqlConnection cnn = _appObject.GetOpenBrandPPConnection())
            {               
                using (SqlCommand cmd = new SqlCommand(sSQL,cnn))
                {
                    cmd.CommandType = CommandType.Text;
                    SqlDataAdapter da = new SqlDataAdapter(cmd);
                    da.MissingSchemaAction = MissingSchemaAction.AddWithKey;
                    SqlCommandBuilder custCB = new SqlCommandBuilder(da);
                    DataSet ds = new DataSet();
                    try
                    {
                        da.Fill(ds, "AttributesGroup");
                        // Index 0 is a placeholder, which btnGo_Click rejects, so real groups
                        // start at index 1.
                        cboGroups.Items.Add("<select group>");
                        foreach (DataRow dr in ds.Tables[0].Rows)
                        {
                            string sName = "";
                            int iAttrGroupID = -1;
                            sName = dr["Name"].ToString();
                            iAttrGroupID = (int)dr["GroupID"];
                            
                            // Hashtable.Add throws on a repeated group name, which lands in the
                            // catch below and aborts the load.
                            m_oNameToGroupID.Add(sName, iAttrGroupID);
                            cboGroups.Items.Add(sName);
                        }
                        // A count of 1 means only the placeholder was added, so the query returned
                        // no groups.
                        if (cboGroups.Items.Count == 1)
                        {
                            MessageBox.Show("There are no attribute groups in the system.  There must be information in the attributes table before you can migrate information.", "Group Loading", MessageBoxButtons.OK, MessageBoxIcon.Error);
                            this.Close();
                        }
                        cboGroups.SelectedIndex = 0;
                    }
                    catch (System.Exception ex)
                    {
                        // The wrapped exception propagates out of Initialize to its caller.
                        throw new System.Exception("There was an error loading the Attribute Groups information.\n\n" + ex.Message + "\n\nIf the problem persists, please contact your system administrator.");
                    }
                }
            }
        }

        private void btnClose_Click(object sender, EventArgs e)
        {
            this.Close();
        }

        /// <summary>
        /// Adds a parameter only for each non-empty filter, matching the LIKE clauses btnGo_Click
        /// appends, so the two must change together. The % wrapping makes it a substring match,
        /// e.g. "12" matches "WS 120".
        /// </summary>
        private void AddMatchParameters(SqlCommand cmd)
        {
            if (txtAttr1Match.Text.Length > 0)
                cmd.Parameters.AddWithValue("@Attr1Match", "%" + txtAttr1Match.Text + "%");
            if (txtAttr2Match.Text.Length > 0)
                cmd.Parameters.AddWithValue("@Attr2Match", "%" + txtAttr2Match.Text + "%");
            if (txtAttr3Match.Text.Length > 0)
                cmd.Parameters.AddWithValue("@Attr3Match", "%" + txtAttr3Match.Text + "%");
        }

        private void btnGo_Click(object sender, EventArgs e)
        {
            int iGroup = -1;
            Hashtable attrTable = new Hashtable();
            SqlDataAdapter da = null;
            DataSet ds = null;
            // Index 0 is the placeholder entry, not a group.
            if (cboGroups.SelectedIndex == 0)
            {
                MessageBox.Show("Please select a group before proceeding.", "Validation", MessageBoxButtons.OK, MessageBoxIcon.Error);
                return;
            }

            // The combo item is the group name, which is the key LoadData stored.
            iGroup = (int)m_oNameToGroupID[cboGroups.SelectedItem];

            string sSQL = "Select ID, Attr1, Attr2, Attr3, AttrValue from Attributes Where GroupID = " + iGroup.ToString();
            string sOrderBy = "";
            // The delete is built with the same filters as the select, so it removes exactly the
            // rows that were read.
            string sRemove = "delete from Attributes where GroupID = " + iGroup.ToString();
            
            if (txtAttr1Match.Text.Length > 0)
            {
                sSQL += " And Attr1 Like @Attr1Match";
                sRemove += " And Attr1 Like @Attr1Match";
                // Ordering is applied only when an Attr1 filter is present.
                sOrderBy = " Order By Attr1";
            }
            if (txtAttr2Match.Text.Length > 0)
            {
                sSQL += " And Attr2 Like @Attr2Match";
                sRemove += " And Attr2 Like @Attr2Match";
            }
            if (txtAttr3Match.Text.Length > 0)
            {
                sSQL += " And Attr3 Like @Attr3Match";
                sRemove += " And Attr3 Like @Attr3Match";
            }
            sSQL += sOrderBy ;

            using (SqlConnection cnn = _appObject.GetOpenBrandPPConnection())
            {
                using (SqlCommand cmd = new SqlCommand(sSQL, cnn))
                {
                    cmd.CommandType = CommandType.Text;
                    AddMatchParameters(cmd);
                    da = new SqlDataAdapter(cmd);
                    SqlCommandBuilder custCB = new SqlCommandBuilder(da);

                    ds = new DataSet();
                    try
                    {
                        // A failed read returns here, before anything is written.
                        da.Fill(ds, "Attributes");
                    }
                    catch (System.Exception )
                    {
                        MessageBox.Show("There were errors loading the attributes table, if the problem persists please contact your system administrator.", "Attributes Loading", MessageBoxButtons.OK, MessageBoxIcon.Error);
                        return;
                    }
                }
                string sAttr1Replace = txtAttr1Replace.Text;
                string sAttr2Replace = txtAttr2Replace.Text;
                string sAttr3Replace = txtAttr3Replace.Text;
                // The radio buttons are grouped and rdoAttr1IsWSID starts checked, so one of these
                // flags picks the WSID column.
                bool bAttr1 = rdoAttr1IsWSID.Checked;
                bool bAttr2 = rdoAttr2IsWSID.Checked;
                bool bAttr3 = rdoAttr3IsWSID.Checked;

                foreach (DataRow dr in ds.Tables[0].Rows)
                {
                    try
                    {
                        int iID = -1;
                        int iWSID = -1;
                        // AttrValue becomes the WID; a non-numeric value throws into the per-row
                        // catch.
                        iID = int.Parse(dr["AttrValue"].ToString());
                        if (bAttr1)
                        {
                            if (sAttr1Replace.Length > 0)
                            {
                                // Every occurrence of the replace text is removed before parsing,
                                // e.g. "WS 42" with replace text "WS" becomes " 42", then "42",
                                // then 42.
                                iWSID = int.Parse(dr["Attr1"].ToString().Replace(sAttr1Replace, "").Trim());
                            }
                            else
                                iWSID = int.Parse(dr["Attr1"].ToString());
                        }
                        else if (bAttr2)
                        {
                            if (sAttr2Replace.Length > 0)
                            {
                                iWSID = int.Parse(dr["Attr2"].ToString().Replace(sAttr2Replace, "").Trim());
                            }
                            else
                                iWSID = int.Parse(dr["Attr2"].ToString());
                        }
                        else if (bAttr3)
                        {
                            if (sAttr3Replace.Length > 0)
                            {
                                iWSID = int.Parse(dr["Attr3"].ToString().Replace(sAttr3Replace, "").Trim());
                            }
                            else
                                iWSID = int.Parse(dr["Attr3"].ToString());
                        }
                        // The first row seen for a WSID wins; later rows with the same WSID are
                        // ignored, and a parsed value of -1 is also skipped.
                        if (iWSID != -1 && iID != -1 && !attrTable.ContainsKey(iWSID))
                        {
                            attrTable.Add(iWSID, iID);
                        }
                    }
                    catch (System.Exception )
                    {
                        // Asked once for each failing row; answering No abandons the whole run
                        // before the destination is touched.
                        if (MessageBox.Show("There were errors loading the attributes table, would you like to continue even though there are errors.", "Attributes Loading", MessageBoxButtons.YesNo, MessageBoxIcon.Error) == DialogResult.No)
                            return;
                    }
                }
                // Deletes every row in WindowsToWindowSets, not just those for this group, and
                // runs only after all parsing is done.
                if (chkClearDestination.Checked)
                {
                    using (SqlCommand clearCmd = new SqlCommand("Delete from WindowsToWindowSets", cnn))
                    {
                        clearCmd.CommandType = CommandType.Text;
                        clearCmd.ExecuteNonQuery();
                    }
                }

                sSQL = "Select * from WindowsToWindowSets order by WSID";
                using (SqlCommand cmd = new SqlCommand(sSQL,cnn))
                {
                    cmd.CommandType = CommandType.Text;
                    da = new SqlDataAdapter(cmd);
                    // Loading the primary key lets SqlCommandBuilder generate the insert and
                    // update commands used by da.Update.
                    da.MissingSchemaAction = MissingSchemaAction.AddWithKey;
                    SqlCommandBuilder custCB = new SqlCommandBuilder(da);

                    ds = new DataSet();
                    da.Fill(ds, "WindowsToWindowSets");

                    // Indexes existing destination rows by WSID; a repeated WSID here makes Add
                    // throw, which this method does not catch.
                    Hashtable wsids = new Hashtable();
                    foreach (DataRow dr in ds.Tables[0].Rows)
                    {
                        int iWSID = -1;
                        iWSID = (int)dr["WSID"];
                        if (iWSID != -1)
                        {
                            wsids.Add(iWSID, dr);
                        }
                    }

                    bool bNew = false;
                    DataRow newDR;
                    foreach (int iTempWSID in attrTable.Keys)
                    {
                        // Hashtable returns null for an absent key, which signals that a new row
                        // is needed.
                        newDR = (DataRow)wsids[iTempWSID];
                        bNew = false;
                        if (newDR == null)
                        {
                            newDR = ds.Tables[0].NewRow();
                            bNew = true;
                        }
                        int iTempWID = -1;
                        iTempWID = (int)attrTable[iTempWSID];
                        // Existing rows get their WID overwritten; new rows are added to the table
                        // only after their fields are set.
                        newDR["WSID"] = iTempWSID;
                        if (iTempWID != -1)
                        {
                            newDR["WID"] = iTempWID;
                        }
                        if (bNew)
                        {
                            ds.Tables[0].Rows.Add(newDR);
                        }
                    }
                    // Inserts the new rows and updates the changed ones; an error here is not
                    // caught in this method.
                    da.Update(ds, "WindowsToWindowSets");
                }

                // Runs after the destination is written and deletes all matched rows, including
                // any that failed to parse and were skipped.
                if (chkRemoveFromAttrTable.Checked)
                {
                    using (SqlCommand custCmd = new SqlCommand(sRemove, cnn))
                    {
                        custCmd.CommandType = CommandType.Text;
                        // Parameters are added again because a SqlParameter cannot belong to two
                        // commands.
                        AddMatchParameters(custCmd);
                        custCmd.ExecuteNonQuery();
                    }
                }
            }
            // Also shown when some rows were skipped after the user chose to continue.
            MessageBox.Show("Command completed successfully", "Confirmation",MessageBoxButtons.OK);
        }
    }
}
