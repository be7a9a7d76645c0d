/*
 * Provides a dialog that edits one product group and writes it to the database. The constructor
 * fills the type combo from the enum and calls LoadData, which clones the caller's client items,
 * reads the business segments not flagged deleted and, for an existing group, copies its name,
 * dates, include flag, type, clients and segments into the controls. Accept runs ValidData, then
 * SaveData, which calls GatherData to copy the controls back into the group object and writes the
 * group row and its client and segment link rows in one transaction. After commit it passes
 * before-and-after serializations of the group to ProductGroupHelper, and the caller reads the
 * result through ProductGroup.
 */
using TormeVex;
using TormeVex.ProductGroups;
using WeltaRiaEditor.Products.Admin;
using WeltaRiaEditor.Products.Admin.Tables;
using ZALDETIA.ParsedForms;
using System;
using System.Collections;
using System.Collections.Generic;
using System.Data;
using System.Data.SqlClient;
using System.Linq;
using System.Windows.Forms;

using SysDataSet = System.Data.DataSet;

namespace WeltaRiaEditor.ProductGroups {
  public partial class FormModifyProductGroup : Form {

    /// <summary>
    /// Caption shared by every message box this form shows.
    /// </summary>
    const string MBOX_CAPTION = "Product Groups";
    /// <summary>
    /// The group being edited; GatherData writes the control values into this same object, so the
    /// caller's instance is changed in place, and SaveData sets its ID for a new record.
    /// </summary>
    private clsProductGroup m_oProductGroup;
    /// <summary>
    /// Plural label for clients, used as the client group box title and inside the "select at least
    /// one" validation message.
    /// </summary>
    private string m_sClientNamePlural = "Clients";
    /// <summary>
    /// Source of the database connections; LoadBusinessSegments and SaveData both need it, so it
    /// must be set before LoadData runs.
    /// </summary>
    private EditorAppObject _appObject = null;
    /// <summary>
    /// Clones of the caller's client items; these, not the caller's own items, are what the client
    /// list view shows.
    /// </summary>
    private List<ListViewItem> m_oFullClientList;
    /// <summary>
    /// Maps each client item's Tag to its cloned item so that LoadData can check the group's
    /// clients by id without scanning the list.
    /// </summary>
    private Hashtable m_oLVIHash;

    /// <summary>
    /// Initializes a new instance of the <see cref="FormModifyProductGroup"/> class.
    /// </summary>
    /// <param name="oPG">The o PG.</param>
    /// <param name="ClientList">The client list.</param>
    /// <param name="appObject">The app object.</param>
    /// <param name="ClientNamePlural">The client name plural.</param>
    public FormModifyProductGroup(clsProductGroup oPG, List<ListViewItem> ClientList, EditorAppObject appObject, string ClientNamePlural) {
      // Must run first: every control field is null until the designer code creates it.
      InitializeComponent();

      // Distinct drops enum members that share one numeric value, so each value appears once in
      // the combo.
      foreach (ProductGroupTypes pgt in Enum.GetValues(typeof(ProductGroupTypes)).Cast<ProductGroupTypes>().Distinct())
      {
          this.cmbType.Items.Add(pgt);
      }
      // Selecting the first item raises cmbType_SelectedIndexChanged, which sets the initial
      // enabled state of the six date pickers from that type.
      this.cmbType.SelectedIndex = 0;

      // Assigned before LoadData because LoadBusinessSegments opens its connection through this
      // object.
      this._appObject = appObject;

      // The configuration flag decides whether the business segment list is filled or hidden.
      this.LoadData(oPG, ClientList, ClientNamePlural, appObject.Config.ShowBizSegmentsOnProductGroupScreen);
    }

    /// <summary>
    /// Gets the product group.
    /// </summary>
    /// <value>The product group.</value>
    public clsProductGroup ProductGroup { get { return m_oProductGroup; } }

    /// <summary>
    /// Loads the data.
    /// </summary>
    /// <param name="oPG">The o PG.</param>
    /// <param name="ClientList">The client list.</param>
    /// <param name="ClientNamePlural">The client name plural.</param>
    /// <param name="ShowBizSegmentList">Should we show the business segment list?</param>
    private void LoadData(clsProductGroup oPG, List<ListViewItem> ClientList, string ClientNamePlural, bool ShowBizSegmentList) {
      
      // set product group object
      m_oProductGroup = oPG;

      // Both collections are rebuilt on each load so items from an earlier call cannot linger.
      m_oFullClientList = new List<ListViewItem>();
      m_oLVIHash = new Hashtable();

      foreach (ListViewItem lvi in ClientList) {
        // A clone is a new item not owned by any other ListView, so it can be added to lvwClients,
        // and checking it here leaves the caller's item untouched.
        ListViewItem NewLVI = (ListViewItem)lvi.Clone();

        m_oFullClientList.Add(NewLVI);
        // Hashtable.Add throws on a duplicate or null key, so every client item must carry a
        // distinct non-null Tag; GatherData later casts that Tag to Guid.
        m_oLVIHash.Add(NewLVI.Tag, NewLVI);
      }

      m_sClientNamePlural = ClientNamePlural;
      grpBranches.Text = m_sClientNamePlural;

      // Segments are read from the database even when the list is hidden; m_oBizSegments is then
      // simply not shown.
      LoadBusinessSegments();

      if (ShowBizSegmentList) {
          // BeginUpdate and EndUpdate suppress repainting while the items are added one by one.
          lvwBizSegments.BeginUpdate();
          // Each item keeps its BusinessSegment in Tag; GatherData reads its Code and LoadData
          // passes it to AppliesToBusinessSegment.
          foreach (BusinessSegment oBS in m_oBizSegments) {
            ListViewItem lvi = new ListViewItem(oBS.Name);
            lvi.Tag = oBS;
            lvwBizSegments.Items.Add(lvi);
          }
          lvwBizSegments.EndUpdate();
      } else {
        grpSegments.Visible = false;
        // Shrinks the form by the hidden box's height so no blank band remains. With the list
        // empty, ValidData's segment loop never runs, so its check passes on the value left by the
        // client check.
        this.Height -= grpSegments.Height;
      }
      

      // if we're loading an existing product group, set the form's control values
      if (oPG != null) {

        // Snapshot of the group before any edits; SaveData hands it to UpdatePrefGlobalChangesXML
        // as the old state, next to the new serialization taken after commit.
        m_sOldSerial = new clsProductGroupsHelper(DateTime.Today).SerializeProductGroup(m_oProductGroup);

        lvwClients.BeginUpdate();

        // add all clients in the client list into the list view control
        lvwClients.Items.AddRange(m_oFullClientList.ToArray());

        txtName.Text = m_oProductGroup.Name;
        // DateTime.MinValue stands for "no date" throughout this form. Unchecking a box raises
        // EnableDates_Checked, which disables the matching picker.
        if (m_oProductGroup.StartQuoteDate == DateTime.MinValue) {
          
          chkQuoteStartDateEnabled.Checked = false;   
        }
        if (m_oProductGroup.StopQuoteDate == DateTime.MinValue) {
          chkQuoteStopDateEnabled.Checked = false;   
        }
        if (m_oProductGroup.StartOrderDate == DateTime.MinValue) {
          chkOrderStartDateEnabled.Checked = false;   
        }
        if (m_oProductGroup.StopOrderDate == DateTime.MinValue) {
          chkOrderStopDateEnabled.Checked = false;   
        }
        if (m_oProductGroup.StartShipDate == DateTime.MinValue) {
          chkShipStartDateEnabled.Checked = false;   
        }
        if (m_oProductGroup.StopShipDate == DateTime.MinValue) {
          chkShipStopDateEnabled.Checked = false;   
        }

        // The guard is needed because a DateTimePicker's minimum date lies above
        // DateTime.MinValue, so assigning it would throw; a picker for an absent date keeps its
        // default value.
        if (m_oProductGroup.StartQuoteDate != DateTime.MinValue)
           dtStartQuoteDate.Value = m_oProductGroup.StartQuoteDate;
        if (m_oProductGroup.StartOrderDate != DateTime.MinValue)
          dtStartOrderDate.Value = m_oProductGroup.StartOrderDate;
        if (m_oProductGroup.StartShipDate != DateTime.MinValue)
          dtStartShipDate.Value = m_oProductGroup.StartShipDate;
        if (m_oProductGroup.StopQuoteDate != DateTime.MinValue)
          dtStopQuoteDate.Value = m_oProductGroup.StopQuoteDate;
        if (m_oProductGroup.StopOrderDate != DateTime.MinValue)
          dtStopOrderDate.Value = m_oProductGroup.StopOrderDate;
        if (m_oProductGroup.StopShipDate != DateTime.MinValue)
          dtStopShipDate.Value = m_oProductGroup.StopShipDate;


        // Exactly one radio button ends up checked, so GatherData can read IsInclude from
        // rdoInclude alone.
        if (oPG.IsInclude == true) {
          rdoInclude.Checked = true;
        }
        else {
          rdoExclude.Checked = true;
        }

        // Setting the type raises cmbType_SelectedIndexChanged, which sets Enabled on all six
        // pickers from the type and their checkboxes. It runs after the checkbox step above.
        cmbType.SelectedItem = oPG.ProductGroupType;

        // loop through the ids in the client list and check the corresponding client
        foreach (Guid g in oPG.ClientList) {
          // Ids with no matching client item are skipped rather than raising an error.
          if (m_oLVIHash.ContainsKey(g))
              ((ListViewItem)m_oLVIHash[g]).Checked = true;
        }

        // Closes the BeginUpdate above so the list repaints once with all checks applied.
        lvwClients.EndUpdate();

        // Setting chkAllSegments raises checkBox5_CheckedChanged only when the value changes, and
        // that handler overwrites every item's check. The per-item loops therefore run after the
        // assignment, so their result is what remains.
        if (oPG.AppliesToAllBusinessSegments()) {
          chkAllSegments.Checked = true;
          foreach (ListViewItem lvi in lvwBizSegments.Items) {
            lvi.Checked = true;
          }
        } else {
          chkAllSegments.Checked = false;
          foreach (ListViewItem lvi in lvwBizSegments.Items) {
            // Tag holds the BusinessSegment placed there while filling the list, so this cast
            // matches that fill.
            BusinessSegment bs = (BusinessSegment)(lvi.Tag);
            if (oPG.AppliesToBusinessSegment(bs)) {
              lvi.Checked = true;
            } else {
              lvi.Checked = false;
            }
          }
        }
      }
    }

    /// <summary>
    /// Segments read by LoadBusinessSegments; created once and cleared on each further load.
    /// </summary>
    private BusinessSegmentList m_oBizSegments;

    /// <summary>
    /// Loads the business segments.
    /// </summary>
    private void LoadBusinessSegments() {

      // Reuses the existing list so a repeat call replaces its contents instead of adding to them.
      if (m_oBizSegments == null) {
        m_oBizSegments = new BusinessSegmentList();
      } else {
        m_oBizSegments.Clear();
      }

      // Rows whose Deleted flag is null or 0 are kept; soft-deleted segments never reach the list.
      string sSQL = "select ID, Name, Code from BusinessSegments where (Deleted is null or deleted = 0)";

      // The connection comes back already open, since ExecuteReader is called without an Open
      // call.
      using (SqlConnection dbConn = this._appObject.GetOpenBrandPPConnection()) {
        using (SqlCommand dbCommand = new SqlCommand(sSQL, dbConn)) {
          dbCommand.CommandType = CommandType.Text;
          using (SqlDataReader reader = dbCommand.ExecuteReader()) {
            while (reader.Read()) {
              string sCode = "";
              string sName = "";
              int iID = 0;
              // A row is added only when ID, Name and Code are all non-null; a row missing any of
              // them is silently skipped.
              if (!Convert.IsDBNull(reader["ID"])) {
                // The direct cast needs the ID column to be a SQL int; another numeric type would
                // throw InvalidCastException.
                iID = (int)reader["ID"];
                if (!Convert.IsDBNull(reader["Name"])) {
                  sName = reader["Name"].ToString();
                  if (!Convert.IsDBNull(reader["Code"])) {
                    sCode = reader["Code"].ToString();

                    BusinessSegment oSeg = new BusinessSegment();
                    oSeg.ID = iID;
                    oSeg.Name = sName;
                    oSeg.Code = sCode;

                    m_oBizSegments.Add(oSeg);
                  }
                }
              }
            }
          }
        }
      }
    }

    /// <summary>
    /// Saves the data.
    /// </summary>
    /// <returns>True/False</returns>
    private bool SaveData() {
      
      // Copies the controls into m_oProductGroup first, so every write below uses the edited
      // values.
      GatherData();

      using (SqlConnection dbConn = _appObject.GetOpenBrandPPConnection()) {
        // Every command below is created with dbTrans, which SqlClient requires while a
        // transaction is pending on the connection; all writes then commit or roll back together.
        using (SqlTransaction dbTrans = dbConn.BeginTransaction()) {
          bool blnCommitted = false;
          try {
            string sSQL = null;
            SqlDataAdapter sda = null;
            SysDataSet ds = null;
            DataRow dr = null;
            // blnNewRecord decides, after the group row is written, whether to fetch a new
            // identity or to soft-delete the existing link rows.
            bool blnNewRecord = false, blnNewPrimaryKey = false;

            // update table data
            sSQL = "select * from ProductGroups where ID = " + m_oProductGroup.ID.ToString();

            using (SqlCommand dbCommand = new SqlCommand(sSQL, dbConn, dbTrans)) {
              dbCommand.CommandType = CommandType.Text;
              sda = new SqlDataAdapter(dbCommand);

              // SqlCommandBuilder derives the INSERT and UPDATE commands from the select.
              // AddWithKey loads the primary key that it needs to build the UPDATE.
              SqlCommandBuilder scb = new SqlCommandBuilder(sda);
              sda.MissingSchemaAction = MissingSchemaAction.AddWithKey;

              ds = new SysDataSet();
              sda.Fill(ds, "ProductGroups");

              // No row with this ID means the group is new, so a fresh row is prepared for insert;
              // otherwise the loaded row is edited in place.
              if (ds.Tables[0].Rows.Count == 0) {
                dr = ds.Tables[0].NewRow();
                blnNewRecord = true;
              } else {
                dr = ds.Tables[0].Rows[0];
              }

              dr["Name"] = m_oProductGroup.Name;
             
                // Each MinValue date is stored as database NULL, the reverse of the mapping
                // LoadData applies when reading.
                if (m_oProductGroup.StartQuoteDate != DateTime.MinValue) {
                  dr["StartQuoteDate"] = m_oProductGroup.StartQuoteDate;
                } else {
                  dr["StartQuoteDate"] = DBNull.Value;
                }
              
                if (m_oProductGroup.StartOrderDate != DateTime.MinValue) {
                  dr["StartOrderDate"] = m_oProductGroup.StartOrderDate;
                } else {
                  dr["StartOrderDate"] = DBNull.Value;
                }
              
                if (m_oProductGroup.StartShipDate != DateTime.MinValue) {
                  dr["StartShipDate"] = m_oProductGroup.StartShipDate;
                } else {
                  dr["StartShipDate"] = DBNull.Value;
                }
              
                if (m_oProductGroup.StopQuoteDate != DateTime.MinValue) {
                  dr["StopQuoteDate"] = m_oProductGroup.StopQuoteDate;
                } else {
                  dr["StopQuoteDate"] = DBNull.Value;
                }
              
                if (m_oProductGroup.StopOrderDate != DateTime.MinValue) {
                  dr["StopOrderDate"] = m_oProductGroup.StopOrderDate;
                } else {
                  dr["StopOrderDate"] = DBNull.Value;
                }
              
                if (m_oProductGroup.StopShipDate != DateTime.MinValue) {
                  dr["StopShipDate"] = m_oProductGroup.StopShipDate;
                } else {
                  dr["StopShipDate"] = DBNull.Value;
                }
              

              // The include flag is stored as 1 or 0 and the type as the enum's numeric value.
              dr["IsInclude"] = (m_oProductGroup.IsInclude ? 1 : 0);
              dr["Type"] = Convert.ToInt16(m_oProductGroup.ProductGroupType);

              if (blnNewRecord) {
                // A new row must be added to the table before Update, or the adapter has nothing
                // to insert.
                ds.Tables[0].Rows.Add(dr);
              }

              sda.Update(ds, "ProductGroups");
            } //update ProductGroups table

            ds = null;
            dr = null;
            if (blnNewRecord) {
              // Reads the identity value produced by the insert just done on this connection and
              // transaction, which becomes the new group's ID.
              sSQL = "select @@identity";

              using (SqlCommand dbCommand = new SqlCommand(sSQL, dbConn, dbTrans)) {
                dbCommand.CommandType = CommandType.Text;
                sda = new SqlDataAdapter(dbCommand);
                SqlCommandBuilder scb = new SqlCommandBuilder(sda);
                sda.MissingSchemaAction = MissingSchemaAction.AddWithKey;

                ds = new SysDataSet();
                sda.Fill(ds);
              }

              dr = ds.Tables[0].Rows[0];
              m_oProductGroup.ID = Convert.ToInt32(dr[0]);

              // An ID below 1 is treated as failure; the throw leads to the catch, which rolls
              // back the insert.
              if (m_oProductGroup.ID < 1) {
                throw new Exception("Error creating new record, invalid ID.");
              }
              ds = null;
              dr = null;

            } else { //if new record entirely

              //delete clients we are going to process or that are no longer included
              sSQL = "update ProductGroupsToClients set deleted = 1 where ProductGroupID = " + m_oProductGroup.ID.ToString();
              // Soft-deletes every client link of this group. The loops below then clear Deleted
              // on links that are still selected and insert new ones. Example: links to A and B,
              // user keeps B and adds C, so A stays deleted, B is re-enabled and C is inserted.
              using (SqlCommand dbCommand = new SqlCommand(sSQL, dbConn, dbTrans)) {
                dbCommand.CommandType = CommandType.Text;
                dbCommand.ExecuteNonQuery();
              }

              // Same soft-delete step for the segment links; a new group skips both because it has
              // no links yet.
              sSQL = "update ProductGroupsToBusinessSegments set deleted = 1 where ProductGroupID = " + m_oProductGroup.ID.ToString();
              using (SqlCommand dbCommand = new SqlCommand(sSQL, dbConn, dbTrans)) {
                dbCommand.CommandType = CommandType.Text;
                dbCommand.ExecuteNonQuery();
              }
            }

            //process and re-enable the rows that the user has selected or values that need updating
            foreach (string segment in m_oProductGroup.BusinessSegmentsThisAppliesTo) {

              // The segment code is passed as a parameter; a null code is sent as an empty string
              // for the lookup.
              sSQL = "select * from ProductGroupsToBusinessSegments where ProductGroupID = " + m_oProductGroup.ID.ToString() + " AND BusinessSegment = @BusinessSegment";

              using (SqlCommand dbCommand = new SqlCommand(sSQL, dbConn, dbTrans)) {
                dbCommand.CommandType = CommandType.Text;
                dbCommand.Parameters.AddWithValue("@BusinessSegment", segment ?? string.Empty);
                sda = new SqlDataAdapter(dbCommand);

                SqlCommandBuilder scb = new SqlCommandBuilder(sda);
                sda.MissingSchemaAction = MissingSchemaAction.AddWithKey;

                ds = new SysDataSet();
                sda.Fill(ds, "ProductGroupsToBusinessSegments");

                // No existing link row means an insert with both keys filled; an existing row,
                // possibly soft-deleted above, has Deleted set back to NULL.
                if (ds.Tables[0].Rows.Count == 0) {
                  dr = ds.Tables[0].NewRow();
                  dr["ProductGroupID"] = m_oProductGroup.ID;
                  dr["BusinessSegment"] = segment;
                  blnNewPrimaryKey = true;
                } else {
                  dr = ds.Tables[0].Rows[0];
                  dr["Deleted"] = DBNull.Value;
                  blnNewPrimaryKey = false;
                }

                if (blnNewPrimaryKey) {
                  ds.Tables[0].Rows.Add(dr);
                }

                sda.Update(ds, "ProductGroupsToBusinessSegments");
              }
            }

            //now do clients
            foreach (Guid guidClientId in m_oProductGroup.ClientList) {
              
              // Each selected client gets its own select, so work grows with the number of checked
              // clients.
              sSQL = "select * from ProductGroupsToClients where ProductGroupID = " + m_oProductGroup.ID.ToString() + " AND ClientID = '" + guidClientId.ToString() + "'";

              using (SqlCommand dbCommand = new SqlCommand(sSQL, dbConn, dbTrans)) {
                dbCommand.CommandType = CommandType.Text;
                sda = new SqlDataAdapter(dbCommand);

                SqlCommandBuilder scb = new SqlCommandBuilder(sda);
                sda.MissingSchemaAction = MissingSchemaAction.AddWithKey;

                ds = new SysDataSet();
                sda.Fill(ds, "ProductGroupsToClients");

                // Same insert-or-revive pattern as the segment links, keyed on ProductGroupID and
                // ClientID.
                if (ds.Tables[0].Rows.Count == 0) {
                  dr = ds.Tables[0].NewRow();
                  dr["ProductGroupID"] = m_oProductGroup.ID;
                  dr["ClientID"] = guidClientId;
                  blnNewPrimaryKey = true;
                } else {
                  dr = ds.Tables[0].Rows[0];
                  dr["Deleted"] = DBNull.Value;
                  blnNewPrimaryKey = false;
                }

                if (blnNewPrimaryKey) {
                  ds.Tables[0].Rows.Add(dr);
                }

                sda.Update(ds, "ProductGroupsToClients");
              }
            } //end list loop

            // Setting blnCommitted right after Commit keeps the catch from rolling back a
            // committed transaction.
            dbTrans.Commit();
            blnCommitted = true;

            // Serializes the group as now saved, to compare with m_sOldSerial.
            string sNewSerial = new clsProductGroupsHelper(DateTime.Today).SerializeProductGroup(m_oProductGroup);
            
            using (SqlConnection CpConn = _appObject.GetOpenCPConnection()) {
              // Runs after commit, so if it throws the saved rows remain, yet the catch still
              // shows the error and the method returns false.
              new ProductGroupHelper().UpdatePrefGlobalChangesXML(m_oProductGroup, CpConn, dbConn, m_sOldSerial, sNewSerial, false);
            }

            return true;

          }
          catch (Exception exc) {
            // Rollback happens only when the failure came before Commit.
            if (dbTrans != null && !blnCommitted) {
              dbTrans.Rollback();
            }
            MessageBox.Show("There was an error saving data:\n" + exc.Message +
                         "\n\nIf the problem persists please contact your system administrator.", MBOX_CAPTION,
                         MessageBoxButtons.OK, MessageBoxIcon.Error);
            // Returning false lets btnAccept_Click offer to close without saving.
            return false;
          }
        }
      }
    }


    /// <summary>
    /// Gathers the data.
    /// </summary>
    private void GatherData() {
      
      // Only the Pricing and AssetPriceIncreases types change the dates; a type that is neither
      // leaves the group's dates as they were.
      m_oProductGroup.Name = txtName.Text;

      if ((ProductGroupTypes)cmbType.SelectedItem == ProductGroupTypes.Pricing)
      {
          if (chkOrderStartDateEnabled.Checked)
          {
              // A checked box takes the picker's value; an unchecked one stores DateTime.MinValue,
              // which SaveData writes as NULL.
              m_oProductGroup.StartOrderDate = dtStartOrderDate.Value;
          }
          else
          {
              m_oProductGroup.StartOrderDate = DateTime.MinValue;
          }

          if (chkQuoteStartDateEnabled.Checked)
          {
              m_oProductGroup.StartQuoteDate = dtStartQuoteDate.Value;
          }
          else
          {
              m_oProductGroup.StartQuoteDate = DateTime.MinValue;
          }

          if (chkShipStartDateEnabled.Checked)
          {
              m_oProductGroup.StartShipDate = dtStartShipDate.Value;
          }
          else
          {
              m_oProductGroup.StartShipDate = DateTime.MinValue;
          }

          if (chkOrderStopDateEnabled.Checked)
          {
              m_oProductGroup.StopOrderDate = dtStopOrderDate.Value;
          }
          else
          {
              m_oProductGroup.StopOrderDate = DateTime.MinValue;
          }

          if (chkQuoteStopDateEnabled.Checked)
          {
              m_oProductGroup.StopQuoteDate = dtStopQuoteDate.Value;
          }
          else
          {
              m_oProductGroup.StopQuoteDate = DateTime.MinValue;
          }

          if (chkShipStopDateEnabled.Checked)
          {
              m_oProductGroup.StopShipDate = dtStopShipDate.Value;
          }
          else
          {
              m_oProductGroup.StopShipDate = DateTime.MinValue;
          }
      }
      else if((ProductGroupTypes)cmbType.SelectedItem == ProductGroupTypes.AssetPriceIncreases)
      {
          // This type carries no dates, so all six are cleared whatever the pickers show.
          m_oProductGroup.StartQuoteDate = DateTime.MinValue;
          m_oProductGroup.StartOrderDate = DateTime.MinValue;
          m_oProductGroup.StartShipDate = DateTime.MinValue;
          m_oProductGroup.StopQuoteDate = DateTime.MinValue;
          m_oProductGroup.StopOrderDate = DateTime.MinValue;
          m_oProductGroup.StopShipDate = DateTime.MinValue;
      }

      m_oProductGroup.IsInclude = rdoInclude.Checked;
      m_oProductGroup.ProductGroupType = (ProductGroupTypes)cmbType.SelectedItem;

      // The client list is rebuilt from scratch, so unchecked clients drop out; each Tag is cast
      // to Guid.
      m_oProductGroup.ClientList.Clear();
      foreach (ListViewItem lvi in lvwClients.Items) {
        if (lvi.Checked) {
          m_oProductGroup.ClientList.Add((Guid)lvi.Tag);
        }
      }

      // Segments are stored by Code, not by Name or ID, and SaveData writes that code into the
      // link table.
      m_oProductGroup.BusinessSegmentsThisAppliesTo.Clear();
      foreach (ListViewItem lvi in lvwBizSegments.Items) {
        if (lvi.Checked) {
          m_oProductGroup.BusinessSegmentsThisAppliesTo.Add(((BusinessSegment)lvi.Tag).Code);
        }
      }
    }

    private string m_sOldSerial;
    

    /// <summary>
    /// Validates the data.
    /// </summary>
    /// <returns>True/False</returns>
    private bool ValidData() {
      // Reused for both the client check and the segment check below.
      bool blnChecked = false;

      // Date order is checked only for Pricing, the one type GatherData copies dates for.
      if ((ProductGroupTypes)cmbType.SelectedItem == ProductGroupTypes.Pricing)
      {

          #region date checking
          //Check that the start dates are before the end dates
          if (chkQuoteStartDateEnabled.Checked && chkQuoteStopDateEnabled.Checked)
          {
              // The strict comparison lets a start date equal its stop date; the check runs only
              // when both boxes of the pair are checked.
              if (dtStartQuoteDate.Value > dtStopQuoteDate.Value)
              {
                  MessageBox.Show("Start Quote date cannot be after Stop Quote date.",
                                  MBOX_CAPTION, MessageBoxButtons.OK,
                                  MessageBoxIcon.Error);
                  return false;
              }
          }

          if (chkOrderStartDateEnabled.Checked && chkOrderStopDateEnabled.Checked)
          {
              if (dtStartOrderDate.Value > dtStopOrderDate.Value)
              {
                  MessageBox.Show("Start Order date cannot be after Stop Order date.",
                                  MBOX_CAPTION, MessageBoxButtons.OK,
                                  MessageBoxIcon.Error);
                  return false;
              }
          }

          if (chkShipStartDateEnabled.Checked && chkShipStopDateEnabled.Checked)
          {
              if (dtStartShipDate.Value > dtStopShipDate.Value)
              {
                  MessageBox.Show("Start Ship date cannot be after Stop Ship date.",
                                  MBOX_CAPTION, MessageBoxButtons.OK,
                                  MessageBoxIcon.Error);
                  return false;
              }
          }
          #endregion
      }

      // Stops at the first checked client; an empty list leaves blnChecked false and fails the
      // check.
      foreach (ListViewItem lvi in lvwClients.Items) {
        blnChecked = lvi.Checked;
        if (blnChecked) { break; }
      }

      if (!blnChecked) {
        MessageBox.Show("Please select at least one of the " + m_sClientNamePlural + " from the list.",
                  MBOX_CAPTION, MessageBoxButtons.OK,
                  MessageBoxIcon.Error);
        return false;
      }

      // If this list has no items, the loop does not run and blnChecked keeps the true value from
      // the client check, so validation passes.
      foreach (ListViewItem lvi in lvwBizSegments.Items) {
        blnChecked = lvi.Checked;
        if (blnChecked) { break; }
      }

      if (!blnChecked) {
        MessageBox.Show("Please select at least one of the Business Segments from the list.",
                  MBOX_CAPTION, MessageBoxButtons.OK,
                  MessageBoxIcon.Error);
        return false;
      }
      return true;
    }

    /// <summary>
    /// Handles the Click event of the btnCancel control.
    /// </summary>
    /// <param name="sender">The source of the event.</param>
    /// <param name="e">The <see cref="System.EventArgs"/> instance containing the event data.</param>
    private void btnCancel_Click(object sender, EventArgs e) {
      // The caller sees Cancel and should ignore any group data.
      this.DialogResult = DialogResult.Cancel;
      this.Close();
    }

    /// <summary>
    /// Handles the Click event of the btnAccept control.
    /// </summary>
    /// <param name="sender">The source of the event.</param>
    /// <param name="e">The <see cref="System.EventArgs"/> instance containing the event data.</param>
    private void btnAccept_Click(object sender, EventArgs e)
    {
        // Nothing is saved unless every check passes; a failed check has already shown its own
        // message.
        if (ValidData())
        {
            if (!SaveData())
            {
                // Answering Yes closes with Cancel; No keeps the dialog open so the user can try
                // Accept again.
                if (MessageBox.Show("There was an error saving product group information would you like to continue without saving?",
                                    MBOX_CAPTION, MessageBoxButtons.YesNo, MessageBoxIcon.Error) == DialogResult.Yes)
                {
                    this.DialogResult = DialogResult.Cancel;
                    this.Close();
                }
            }
            else
            {
                // OK tells the caller that the group was saved and ProductGroup holds the stored
                // values, including a new ID.
                this.DialogResult = DialogResult.OK;
                this.Close();
            }
        }
    }

    /// <summary>
    /// Handles the SelectedIndexChanged event of the cmbType control.
    /// </summary>
    /// <param name="sender">The source of the event.</param>
    /// <param name="e">The <see cref="System.EventArgs"/> instance containing the event data.</param>
    private void cmbType_SelectedIndexChanged(object sender, EventArgs e)
    {
        // AssetPriceIncreases disables all six pickers regardless of their checkboxes.
        if ((ProductGroupTypes)cmbType.SelectedItem == ProductGroupTypes.AssetPriceIncreases)
        {
            dtStartOrderDate.Enabled = false;
            dtStartQuoteDate.Enabled = false;
            dtStartShipDate.Enabled = false;
            dtStopOrderDate.Enabled = false;
            dtStopQuoteDate.Enabled = false;
            dtStopShipDate.Enabled = false;
        }
        else if ((ProductGroupTypes)cmbType.SelectedItem == ProductGroupTypes.Pricing)
        {
            // For Pricing each picker follows its own checkbox, restoring the state
            // EnableDates_Checked would set.
            dtStartOrderDate.Enabled = chkOrderStartDateEnabled.Checked;
            dtStartQuoteDate.Enabled = chkQuoteStartDateEnabled.Checked;
            dtStartShipDate.Enabled = chkShipStartDateEnabled.Checked;
            dtStopOrderDate.Enabled = chkOrderStopDateEnabled.Checked;
            dtStopQuoteDate.Enabled = chkQuoteStopDateEnabled.Checked;
            dtStopShipDate.Enabled = chkShipStopDateEnabled.Checked;
        }
    }

    /// <summary>
    /// Handles the Click event of the btnSelectAll control.
    /// </summary>
    /// <param name="sender">The source of the event.</param>
    /// <param name="e">The <see cref="System.EventArgs"/> instance containing the event data.</param>
    private void btnSelectAll_Click(object sender, EventArgs e) {
      // Only unchecked items are touched, so items that are already checked raise no extra check
      // event.
      if (lvwClients.Items.Count > 0) {
        foreach (ListViewItem lvi in lvwClients.Items) {
          if (!lvi.Checked) {
            lvi.Checked = true;
          }
        }
      }
    }

    /// <summary>
    /// Handles the Click event of the btnDeselectAll control.
    /// </summary>
    /// <param name="sender">The source of the event.</param>
    /// <param name="e">The <see cref="System.EventArgs"/> instance containing the event data.</param>
    private void btnDeselectAll_Click(object sender, EventArgs e) {
      // Mirror of Select All: only items that are currently checked are changed.
      if (lvwClients.Items.Count > 0) {
        foreach (ListViewItem lvi in lvwClients.Items) {
          if (lvi.Checked) {
            lvi.Checked = false;
          }
        }
      }
    }

    /// <summary>
    /// Handles the CheckedChanged event of the EnableDates_Checked control.
    /// </summary>
    /// <param name="sender">The source of the event.</param>
    /// <param name="e">The <see cref="System.EventArgs"/> instance containing the event data.</param>
    private void EnableDates_Checked(object sender, EventArgs e) {
      // One handler serves all six checkboxes; comparing sender picks the single picker to toggle.
      // It does not look at the selected type.
      if (sender == chkQuoteStartDateEnabled) {
        dtStartQuoteDate.Enabled = chkQuoteStartDateEnabled.Checked;
      }
      if (sender == chkQuoteStopDateEnabled) {
        dtStopQuoteDate.Enabled = chkQuoteStopDateEnabled.Checked;
      }
      if (sender == chkOrderStartDateEnabled) {
        dtStartOrderDate.Enabled = chkOrderStartDateEnabled.Checked;
      }
      if (sender == chkOrderStopDateEnabled) {
        dtStopOrderDate.Enabled = chkOrderStopDateEnabled.Checked;
      }
      if (sender == chkShipStartDateEnabled) {
        dtStartShipDate.Enabled = chkShipStartDateEnabled.Checked;
      }
      if (sender == chkShipStopDateEnabled) {
        dtStopShipDate.Enabled = chkShipStopDateEnabled.Checked;
      }
    }

    /// <summary>
    /// Handles the CheckedChanged event of the checkBox5 control.
    /// </summary>
    /// <param name="sender">The source of the event.</param>
    /// <param name="e">The <see cref="System.EventArgs"/> instance containing the event data.</param>
    private void checkBox5_CheckedChanged(object sender, EventArgs e) {
      // Checking "all segments" disables the list and checks every item; unchecking enables it and
      // clears every item, so the user must pick at least one again.
      lvwBizSegments.Enabled = !chkAllSegments.Checked;
      foreach (ListViewItem lvi in lvwBizSegments.Items) {
        lvi.Checked = chkAllSegments.Checked;
      }
    }  
  }
}
