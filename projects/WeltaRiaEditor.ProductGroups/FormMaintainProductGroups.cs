/*
 * Shows the non-deleted product groups in a list view and lets the user add, edit and soft-delete
 * them, or open the combination-links dialog. On construction LoadData reads every client from the
 * CP connection into a shared list of items tagged with the client Guid. It then reads product
 * groups from the BrandPP connection, fetches each group's client IDs and business segments, and
 * hands each built clsProductGroup to AddProductGroupToTree. Each product-group row carries its
 * clsProductGroup in Tag, and m_oLVIHash maps tags to rows for both clients and groups. Add and
 * edit open FormModifyProductGroup with the client list, then add or rebuild the row once that
 * dialog returns OK.
 */
using System;
using System.Drawing;
using System.Collections;
using System.Collections.Generic;
using System.Windows.Forms;
using System.Data;
using System.Data.SqlClient;
using TormeVex.ProductGroups;

namespace WeltaRiaEditor.ProductGroups
{
    public class FormMaintainProductGroups : System.Windows.Forms.Form
    {
        #region Constructor

        /// <summary>
        /// Stores the app object before InitializeComponent and LoadData, because LoadData opens
        /// both connections through it. The plural client label defaults to "Clients" and is
        /// replaced only by a non-empty configured override. Data loads synchronously inside the
        /// constructor, so the list is filled, or an error box has been shown, before the form can
        /// be displayed.
        /// </summary>
        public FormMaintainProductGroups(EditorAppObject appObject)
        {
            _appObject = appObject;
            
            // Required for Windows Form Designer support
            InitializeComponent();

            if (appObject.Config.ClientOverrideNamePlural.Length > 0)
            {
                m_sClientNamePlural = appObject.Config.ClientOverrideNamePlural;
            }

            LoadData();

        }

        #endregion

        #region Implementation Data

        /// <summary>
        /// Client rows built once in LoadData in ClientName order, each tagged with its ClientID
        /// Guid; the same list instance is handed to every FormModifyProductGroup dialog opened
        /// from this form.
        /// </summary>
        private List<ListViewItem> m_oFullClientList;
        /// <summary>
        /// Maps each list item's Tag to its item, holding boxed client Guids and clsProductGroup
        /// objects as keys in the same table. Hashtable.Add throws on a key already present, so a
        /// duplicate ClientID ends client loading, and UpdateProductGroupTreeItem must remove the
        /// old key before re-adding it.
        /// </summary>
        private Hashtable m_oLVIHash;
        private System.Windows.Forms.ColumnHeader colType;
        private EditorAppObject _appObject;
        /// <summary>
        /// Caption for this form's message boxes; the combinations error box uses its own caption.
        /// </summary>
        private const string MBOX_CAPTION = "Maintain Product Groups";
        /// <summary>
        /// Plural label for clients that is passed to the modify dialog; the constructor replaces
        /// it when the configuration supplies a non-empty override.
        /// </summary>
        string m_sClientNamePlural = "Clients";

        #endregion

        #region Implementation

        /// <summary>
        /// Fills the form in two phases, clients first and then product groups, each on its own
        /// connection. A failure on any client row shows an error and returns, so no product groups
        /// load either. A failure on a product-group row stops loading at that row, and rows
        /// already added stay in the list.
        /// </summary>
        private void LoadData()
        {
            m_oFullClientList = new List<ListViewItem>();
            m_oLVIHash = new Hashtable();

            DataSet oDs = null;
            string strSQL = "";


            // Get the list of available clients/companies

            using (SqlConnection oCon = _appObject.GetOpenCPConnection())
            {
                strSQL = "select ClientName, ClientID from Clients order by ClientName";
                using (SqlCommand oComand = new SqlCommand(strSQL, oCon))
                {
                    oComand.CommandType = CommandType.Text;
                    SqlDataAdapter oAdapter = new SqlDataAdapter(oComand);
                    oDs = new DataSet();
                    oAdapter.Fill(oDs, "Clients");
                }
            }
            // An empty result skips the loop, leaving m_oFullClientList empty so the dialogs
            // receive no clients.
            if (oDs.Tables[0].Rows.Count > 0)
            {
                foreach (DataRow oRow in oDs.Tables[0].Rows)
                {
                    try
                    {
                        ListViewItem oLVI = new ListViewItem(oRow["ClientName"].ToString());
                        // The unboxing cast needs a non-null uniqueidentifier value; DBNull or
                        // another type throws InvalidCastException, which lands in the catch
                        // below.
                        oLVI.Tag = (Guid)oRow["ClientID"];
                        m_oFullClientList.Add(oLVI);
                        m_oLVIHash.Add(oLVI.Tag, oLVI);
                    }
                    catch (Exception ex)
                    {
                        System.Windows.Forms.MessageBox.Show("There was an error loading clients:\n" 
                            + ex.Message + "\n\nIf the problem persists please contact your system administrator.", 
                            MBOX_CAPTION, MessageBoxButtons.OK, MessageBoxIcon.Error);
                        // Returning here skips the product-group phase entirely, so the list view
                        // stays empty.
                        return;
                    }
                }
            }
            oDs = null;

            // Product groups, their client links and their business segments all come through this
            // one connection, which stays open for the per-group link queries below.
            using (SqlConnection oCon = _appObject.GetOpenBrandPPConnection())
            {
                // Rows flagged deleted = 1 are hidden; btnDelete_Click sets that flag instead of
                // removing rows.
                strSQL = "select * from ProductGroups where (deleted = 0 or deleted is null)";
                using (SqlCommand oComand = new SqlCommand(strSQL, oCon))
                {
                    oComand.CommandType = CommandType.Text;
                    SqlDataAdapter oAdapter = new SqlDataAdapter(oComand);
                    oDs = new DataSet();
                    oAdapter.Fill(oDs, "ProductGroups");
                }
                if (oDs.Tables[0].Rows.Count > 0)
                {
                    foreach (DataRow oRow in oDs.Tables[0].Rows)
                    {
                        try
                        {
                            // ID falls back to -1 when the value is null or not a boxed int,
                            // because the unboxing cast throws and the empty catch swallows it.
                            // Such a group still loads, but with no client or segment links.
                            int iPGID = -1;
                            try { iPGID = (int)oRow["ID"]; }
                            catch { }
                            string strName = oRow["Name"].ToString();
                            DateTime dtStartQ = DateTime.MinValue;
                            DateTime dtStartO = DateTime.MinValue;
                            DateTime dtStartS = DateTime.MinValue;
                            DateTime dtStopQ = DateTime.MinValue;
                            DateTime dtStopO = DateTime.MinValue;
                            DateTime dtStopS = DateTime.MinValue;
                            // Each nullable date maps DBNull to DateTime.MinValue, which
                            // AddProductGroupToTree treats as not set and shows as a blank cell.
                            if (oRow["StartQuoteDate"] != System.DBNull.Value)
                            {
                                dtStartQ = (DateTime)oRow["StartQuoteDate"];
                            }
                            else
                            {
                                dtStartQ = DateTime.MinValue;
                            }
                            if (oRow["StartOrderDate"] != System.DBNull.Value)
                            {
                                dtStartO = (DateTime)oRow["StartOrderDate"];
                            }
                            else
                            {
                                dtStartO = DateTime.MinValue;
                            }
                            if (oRow["StartShipDate"] != System.DBNull.Value)
                            {
                                dtStartS = (DateTime)oRow["StartShipDate"];
                            }
                            else
                            {
                                dtStartS = DateTime.MinValue;
                            }
                            if (oRow["StopQuoteDate"] != System.DBNull.Value)
                            {
                                dtStopQ = (DateTime)oRow["StopQuoteDate"];
                            }
                            else
                            {
                                dtStopQ = DateTime.MinValue;
                            }
                            if (oRow["StopOrderDate"] != System.DBNull.Value)
                            {
                                dtStopO = (DateTime)oRow["StopOrderDate"];
                            }
                            else
                            {
                                dtStopO = DateTime.MinValue;
                            }
                            if (oRow["StopShipDate"] != System.DBNull.Value)
                            {
                                dtStopS = (DateTime)oRow["StopShipDate"];
                            }
                            else
                            {
                                dtStopS = DateTime.MinValue;
                            }
                            bool blnIncl = false;
                            // bool.Parse accepts only "True" or "False" text, trimmed and
                            // case-insensitive; a bit value gives that text through ToString,
                            // while DBNull gives an empty string that throws and leaves the flag
                            // false.
                            try { blnIncl = bool.Parse(oRow["IsInclude"].ToString()); }
                            catch { }
                            ProductGroupTypes eType = ProductGroupTypes.ProductGroup;
                            // Convert.ToInt32 throws on DBNull, leaving the ProductGroup default.
                            // The enum cast itself never throws, so an integer with no matching
                            // named member is kept and later shows as digits in the type column.
                            try { eType = ((ProductGroupTypes)Convert.ToInt32(oRow["Type"])); }
                            catch { }
                            List<Guid> lstClientIDs = new List<Guid>();
                            List<string> lstBSegments = new List<string>();
                            // Only positive IDs fetch links; a fallback -1 or a 0 ID leaves both
                            // lists empty.
                            if (iPGID > 0)
                            {
                                DataSet oDs2 = null;
                                // Links flagged deleted are excluded, using the same filter as the
                                // group query above.
                                strSQL = "select ClientID from ProductGroupsToClients " +
                                    "Where ProductGroupID = " + iPGID.ToString()
                                    + " and (deleted = 0 or deleted is null)";
                                using (SqlCommand oCommand = new SqlCommand(strSQL, oCon))
                                {
                                    oCommand.CommandType = CommandType.Text;
                                    SqlDataAdapter oAdapter = new SqlDataAdapter(oCommand);
                                    oDs2 = new DataSet();
                                    oAdapter.Fill(oDs2, "ProductGroupsToClients");
                                }
                                if (oDs2.Tables[0].Rows.Count > 0)
                                {
                                    foreach (DataRow oRow2 in oDs2.Tables[0].Rows)
                                    {
                                        lstClientIDs.Add((Guid)oRow2["ClientID"]);
                                    }
                                }
                                oDs2 = null;

                                // now get the business segments
                                strSQL = "select BusinessSegment from ProductGroupsToBusinessSegments " +
                                    "Where ProductGroupID = " + iPGID.ToString()
                                    + " and (deleted = 0 or deleted is null)";
                                using (SqlCommand oCommand = new SqlCommand(strSQL, oCon))
                                {
                                    oCommand.CommandType = CommandType.Text;
                                    SqlDataAdapter oAdapter = new SqlDataAdapter(oCommand);

                                    oDs2 = new DataSet();
                                    oAdapter.Fill(oDs2, "ProductGroupsToBusinessSegments");
                                }

                                if (oDs2.Tables[0].Rows.Count > 0)
                                {
                                    foreach (DataRow oRow2 in oDs2.Tables[0].Rows)
                                    {
                                        // Segments are kept in their string form, and duplicate
                                        // rows become duplicate list entries.
                                        lstBSegments.Add(oRow2["BusinessSegment"].ToString());
                                    }
                                }
                                oDs2 = null;
                            }
                            // Dates are passed as start quote, order and ship, then stop quote,
                            // order and ship, which is the same order as the list columns.
                            clsProductGroup oPG = new clsProductGroup(iPGID, strName, dtStartQ, dtStartO, dtStartS, dtStopQ, dtStopO, dtStopS, blnIncl, eType, lstClientIDs, lstBSegments);
                            if (oPG != null)
                            {
                                // Each group gets its row as soon as it is built, so an error on a
                                // later row still leaves earlier ones visible.
                                AddProductGroupToTree(oPG);
                                oPG = null;
                            }
                        }
                        catch (Exception ex)
                        {
                            System.Windows.Forms.MessageBox.Show("There was an error loading product groups:\n"
                                + ex.Message + "\n\nIf the problem persists please contact your system administrator.", 
                                MBOX_CAPTION, MessageBoxButtons.OK, MessageBoxIcon.Error);
                            return;
                        }
                    }
                }
            }
        }

        #endregion

        /// <summary>
        /// Builds one row whose sub-items must follow the column order set in InitializeComponent:
        /// name, three start dates, three stop dates, then type. A date not after DateTime.MinValue
        /// shows blank, and any other date uses the current culture's short date format. Because
        /// the view sorts ascending by item text, the new row lands by name rather than at the end.
        /// </summary>
        private void AddProductGroupToTree(clsProductGroup oPG)
        {
            ListViewItem oLVI = new ListViewItem(oPG.Name);
            if (oPG.StartQuoteDate > DateTime.MinValue)
            {
                oLVI.SubItems.Add(oPG.StartQuoteDate.ToShortDateString());
            }
            else
            {
                oLVI.SubItems.Add("");
            }
            if (oPG.StartOrderDate > DateTime.MinValue)
            {
                oLVI.SubItems.Add(oPG.StartOrderDate.ToShortDateString());
            }
            else
            {
                oLVI.SubItems.Add("");
            }
            if (oPG.StartShipDate > DateTime.MinValue)
            {
                oLVI.SubItems.Add(oPG.StartShipDate.ToShortDateString());
            }
            else
            {
                oLVI.SubItems.Add("");
            }
            if (oPG.StopQuoteDate > DateTime.MinValue)
            {
                oLVI.SubItems.Add(oPG.StopQuoteDate.ToShortDateString());
            }
            else
            {
                oLVI.SubItems.Add("");
            }
            if (oPG.StopOrderDate > DateTime.MinValue)
            {
                oLVI.SubItems.Add(oPG.StopOrderDate.ToShortDateString());
            }
            else
            {
                oLVI.SubItems.Add("");
            }
            if (oPG.StopShipDate > DateTime.MinValue)
            {
                oLVI.SubItems.Add(oPG.StopShipDate.ToShortDateString());
            }
            else
            {
                oLVI.SubItems.Add("");
            }
            oLVI.SubItems.Add(oPG.ProductGroupType.ToString());
            oLVI.Tag = oPG;
            this.lvwProductGroups.Items.Add(oLVI);
            // The clsProductGroup object itself is the hash key, so adding a row for the same
            // object twice throws.
            m_oLVIHash.Add(oLVI.Tag, oLVI);
        }


        /// <summary>
        /// Replaces a row instead of editing its sub-items: the old tag leaves the hash and the old
        /// item leaves the list, then a fresh item with AddProductGroupToTree's layout is added.
        /// Removing first matters because EditItem passes the row's own tag back in, and adding an
        /// existing key to the Hashtable would throw. The new item starts unselected.
        /// </summary>
        private void UpdateProductGroupTreeItem(ListViewItem oLVI, clsProductGroup oPG)
        {
            this.m_oLVIHash.Remove(oLVI.Tag);
            this.lvwProductGroups.Items.Remove(oLVI);
            ListViewItem oItem = new ListViewItem(oPG.Name);
            if (oPG.StartQuoteDate > DateTime.MinValue)
            {
                oItem.SubItems.Add(oPG.StartQuoteDate.ToShortDateString());
            }
            else
            {
                oItem.SubItems.Add("");
            }
            if (oPG.StartOrderDate > DateTime.MinValue)
            {
                oItem.SubItems.Add(oPG.StartOrderDate.ToShortDateString());
            }
            else
            {
                oItem.SubItems.Add("");
            }
            if (oPG.StartShipDate > DateTime.MinValue)
            {
                oItem.SubItems.Add(oPG.StartShipDate.ToShortDateString());
            }
            else
            {
                oItem.SubItems.Add("");
            }
            if (oPG.StopQuoteDate > DateTime.MinValue)
            {
                oItem.SubItems.Add(oPG.StopQuoteDate.ToShortDateString());
            }
            else
            {
                oItem.SubItems.Add("");
            }
            if (oPG.StopOrderDate > DateTime.MinValue)
            {
                oItem.SubItems.Add(oPG.StopOrderDate.ToShortDateString());
            }
            else
            {
                oItem.SubItems.Add("");
            }
            if (oPG.StopShipDate > DateTime.MinValue)
            {
                oItem.SubItems.Add(oPG.StopShipDate.ToShortDateString());
            }
            else
            {
                oItem.SubItems.Add("");
            }
            oItem.SubItems.Add(oPG.ProductGroupType.ToString());
            oItem.Tag = oPG;
            this.m_oLVIHash.Add(oItem.Tag, oItem);
            this.lvwProductGroups.Items.Add(oItem);
        }

        /// <summary>
        /// Opens the modify dialog on the single selected group, passing the group object itself
        /// plus the shared client list. On OK the row is rebuilt from that same Tag object, so the
        /// refreshed cells show whatever values the dialog left on it; any other result leaves the
        /// row as it was. With no selection a warning is shown, and more than one selected item
        /// gets a separate warning.
        /// </summary>
        private void EditItem()
        {
            if (lvwProductGroups.SelectedItems.Count == 1)
            {
                using (FormModifyProductGroup oForm = new FormModifyProductGroup((clsProductGroup)this.lvwProductGroups.SelectedItems[0].Tag, this.m_oFullClientList, this._appObject, m_sClientNamePlural))
                {
                    oForm.Icon = this.Icon;
                    if (oForm.ShowDialog() == DialogResult.OK)
                    {
                        // SelectedItems[0] is read again after the modal dialog closes, and it is
                        // still the row whose tag was passed in, because the modal dialog blocked
                        // input to this form.
                        this.UpdateProductGroupTreeItem(this.lvwProductGroups.SelectedItems[0], (clsProductGroup)this.lvwProductGroups.SelectedItems[0].Tag);
                    }
                }
            }
            else if (lvwProductGroups.SelectedItems.Count < 1)
            {
                System.Windows.Forms.MessageBox.Show("You must select an item before you can edit one",
                    MBOX_CAPTION,
                    MessageBoxButtons.OK,
                    MessageBoxIcon.Warning);
            }
            else
            {
                System.Windows.Forms.MessageBox.Show("You can only edit one product group at a time, please choose one product group and try again.",
                    MBOX_CAPTION,
                    MessageBoxButtons.OK,
                    MessageBoxIcon.Warning);
            }

        }

        private void btnClose_Click(object sender, System.EventArgs e)
        {
            // Closing the form leaves earlier database changes as they are; there is nothing
            // pending to save here.
            this.Close();
        }

        /// <summary>
        /// A new group starts with all six dates set to today, so the dialog opens with real dates
        /// rather than blanks. A row is added only when the dialog returns OK; otherwise the new
        /// object is dropped.
        /// </summary>
        private void btnAdd_Click(object sender, System.EventArgs e)
        {
            clsProductGroup oNewPG = new clsProductGroup();
            oNewPG.StartQuoteDate = DateTime.Today;
            oNewPG.StopQuoteDate = DateTime.Today;
            oNewPG.StartOrderDate = DateTime.Today;
            oNewPG.StopOrderDate = DateTime.Today;
            oNewPG.StartShipDate = DateTime.Today;
            oNewPG.StopShipDate = DateTime.Today;
            using (FormModifyProductGroup oForm = new FormModifyProductGroup(oNewPG, this.m_oFullClientList, this._appObject, m_sClientNamePlural))
            {
                oForm.Icon = this.Icon;
                if (oForm.ShowDialog() == DialogResult.OK)
                {
                    this.AddProductGroupToTree(oNewPG);
                }
            }                

        }

        private void btnEdit_Click(object sender, System.EventArgs e)
        {
            this.EditItem();
        }

        /// <summary>
        /// Soft-deletes each selected group after a Yes confirmation. It flags the group row and
        /// its client links as deleted, calls DataAccess.DeleteProductGroupLinksByProductGroup,
        /// records the change through ProductGroupHelper using both connections, and only then
        /// drops the row from the list. An exception shows an error and stops the loop; groups
        /// handled before it are already deleted and removed from view.
        /// </summary>
        private void btnDelete_Click(object sender, System.EventArgs e)
        {
            if ((lvwProductGroups.SelectedItems.Count > 0) && (
                System.Windows.Forms.MessageBox.Show("Are you sure you would like to delete the selected product groups?", 
                MBOX_CAPTION, MessageBoxButtons.YesNo, MessageBoxIcon.Warning) == DialogResult.Yes))
            {
                foreach (ListViewItem oLVI in lvwProductGroups.SelectedItems)
                {
                    try
                    {
                        string strSql = "update productgroups set deleted = 1 where ID = " + ((clsProductGroup)oLVI.Tag).ID.ToString();
                        // Each selected group gets its own BrandPP connection, disposed before the
                        // next group is processed.
                        using (SqlConnection oCon = _appObject.GetOpenBrandPPConnection())
                        {
                            using (SqlCommand oComand = new SqlCommand(strSql, oCon))
                            {
                                oComand.CommandType = CommandType.Text;
                                oComand.ExecuteNonQuery();
                            }


                            // Delete any client links associated with the product group
                            strSql = "update ProductGroupsToClients set deleted = 1 where ProductGroupID = " + ((clsProductGroup)oLVI.Tag).ID.ToString();
                            using (SqlCommand oCommand = new SqlCommand(strSql, oCon))
                            {
                                oCommand.CommandType = CommandType.Text;
                                oCommand.ExecuteNonQuery();
                            }

                            // Delete any FromRel, ToRel, Any relationships associated with this product group
                            _appObject.DataAccess.DeleteProductGroupLinksByProductGroup(((clsProductGroup)oLVI.Tag).ID);
                            // The CP connection is opened only for this call, which also receives
                            // the still-open BrandPP connection and the group serialized by a
                            // helper constructed with today's date.
                            using (SqlConnection oCon2 = this._appObject.GetOpenCPConnection())
                            {
                                ProductGroupHelper oHelper = new ProductGroupHelper();
                                clsProductGroupsHelper oGlobalPGHelper = new clsProductGroupsHelper(DateTime.Today);
                                oHelper.UpdatePrefGlobalChangesXML((clsProductGroup)oLVI.Tag, oCon2, oCon, oGlobalPGHelper.SerializeProductGroup((clsProductGroup)oLVI.Tag), "", true);
                            }
                        }
                        // The row is removed only after every database step for the group has
                        // succeeded, so a group whose update threw stays listed.
                        lvwProductGroups.Items.Remove(oLVI);
                    }
                    catch (Exception ex)
                    {
                        System.Windows.Forms.MessageBox.Show("There was an error deleting product groups:\n" + ex.Message + "\n\nPlease contact your system administrator if the problem persists.", 
                            MBOX_CAPTION, MessageBoxButtons.OK, MessageBoxIcon.Error);
                        return;
                    }
                }
            }
        }

        /// <summary>
        /// A double-click follows the same selection checks and edit path as the Edit button.
        /// </summary>
        private void lvwProductGroups_DoubleClick(object sender, System.EventArgs e)
        {
            this.EditItem();
        }

        /// <summary>
        /// Initialize must succeed before the dialog is shown. If it throws, the error is reported
        /// under its own caption, and the using block still disposes the form that was never shown.
        /// </summary>
        private void btnCombinationLinks_Click(object sender, System.EventArgs e)
        {
            using (frmCombinationProductGroupLinks oForm = new frmCombinationProductGroupLinks())
            {
                oForm.Icon = this.Icon;
                try
                {
                    oForm.Initialize(_appObject);
                }
                catch (Exception ex)
                {
                    System.Windows.Forms.MessageBox.Show("Error loading form:\n\n" + ex.Message + "\n\nIf the problem persists, please contact your system administrator.", 
                        "Combinations Form", MessageBoxButtons.OK, MessageBoxIcon.Error);
                    return;
                }
                oForm.ShowDialog();

            }
        }

        #region Windows Designer generated code

        /// <summary>
        /// Disposes the designer container, when one exists, only on an explicit dispose, then lets
        /// the base form release its controls.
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

        /// <summary>
        /// Layout, text and column headings come from the form's resources. The code here fixes
        /// single selection, ascending sort by item text and details view, which EditItem and the
        /// row layout depend on.
        /// </summary>
        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(FormMaintainProductGroups));
            this.lvwProductGroups = new System.Windows.Forms.ListView();
            this.colName = new System.Windows.Forms.ColumnHeader();
            this.colStartQuoteDate = new System.Windows.Forms.ColumnHeader();
            this.colStartOrderDate = new System.Windows.Forms.ColumnHeader();
            this.colStartShipDate = new System.Windows.Forms.ColumnHeader();
            this.colStopQuoteDate = new System.Windows.Forms.ColumnHeader();
            this.colStopOrderDate = new System.Windows.Forms.ColumnHeader();
            this.colStopShipDate = new System.Windows.Forms.ColumnHeader();
            this.colType = new System.Windows.Forms.ColumnHeader();
            this.btnAdd = new System.Windows.Forms.Button();
            this.btnEdit = new System.Windows.Forms.Button();
            this.btnDelete = new System.Windows.Forms.Button();
            this.btnClose = new System.Windows.Forms.Button();
            this.btnCombinationLinks = new System.Windows.Forms.Button();
            this.SuspendLayout();
            // 
            // lvwProductGroups
            // 
            this.lvwProductGroups.Columns.AddRange(new System.Windows.Forms.ColumnHeader[] {
                                                                                                                                this.colName,
                                                                                                                                this.colStartQuoteDate,
                                                                                                                                this.colStartOrderDate,
                                                                                                                                this.colStartShipDate,
                                                                                                                                this.colStopQuoteDate,
                                                                                                                                this.colStopOrderDate,
                                                                                                                                this.colStopShipDate,
                                                                                                                                this.colType});
            resources.ApplyResources(this.lvwProductGroups, "lvwProductGroups");
            this.lvwProductGroups.MultiSelect = false;
            this.lvwProductGroups.Name = "lvwProductGroups";
            this.lvwProductGroups.Sorting = System.Windows.Forms.SortOrder.Ascending;
            this.lvwProductGroups.UseCompatibleStateImageBehavior = false;
            this.lvwProductGroups.View = System.Windows.Forms.View.Details;
            this.lvwProductGroups.DoubleClick += new System.EventHandler(this.lvwProductGroups_DoubleClick);
            // 
            // colName
            // 
            resources.ApplyResources(this.colName, "colName");
            // 
            // colStartQuoteDate
            // 
            resources.ApplyResources(this.colStartQuoteDate, "colStartQuoteDate");
            // 
            // colStartOrderDate
            // 
            resources.ApplyResources(this.colStartOrderDate, "colStartOrderDate");
            // 
            // colStartShipDate
            // 
            resources.ApplyResources(this.colStartShipDate, "colStartShipDate");
            // 
            // colStopQuoteDate
            // 
            resources.ApplyResources(this.colStopQuoteDate, "colStopQuoteDate");
            // 
            // colStopOrderDate
            // 
            resources.ApplyResources(this.colStopOrderDate, "colStopOrderDate");
            // 
            // colStopShipDate
            // 
            resources.ApplyResources(this.colStopShipDate, "colStopShipDate");
            // 
            // colType
            // 
            resources.ApplyResources(this.colType, "colType");
            // 
            // btnAdd
            // 
            resources.ApplyResources(this.btnAdd, "btnAdd");
            this.btnAdd.Name = "btnAdd";
            this.btnAdd.UseVisualStyleBackColor = true;
            this.btnAdd.Click += new System.EventHandler(this.btnAdd_Click);
            // 
            // btnEdit
            // 
            resources.ApplyResources(this.btnEdit, "btnEdit");
            this.btnEdit.Name = "btnEdit";
            this.btnEdit.UseVisualStyleBackColor = true;
            this.btnEdit.Click += new System.EventHandler(this.btnEdit_Click);
            // 
            // btnDelete
            // 
            resources.ApplyResources(this.btnDelete, "btnDelete");
            this.btnDelete.Name = "btnDelete";
            this.btnDelete.UseVisualStyleBackColor = true;
            this.btnDelete.Click += new System.EventHandler(this.btnDelete_Click);
            // 
            // btnClose
            // 
            resources.ApplyResources(this.btnClose, "btnClose");
            this.btnClose.Name = "btnClose";
            this.btnClose.UseVisualStyleBackColor = true;
            this.btnClose.Click += new System.EventHandler(this.btnClose_Click);
            // 
            // btnCombinationLinks
            // 
            resources.ApplyResources(this.btnCombinationLinks, "btnCombinationLinks");
            this.btnCombinationLinks.Name = "btnCombinationLinks";
            this.btnCombinationLinks.UseVisualStyleBackColor = true;
            this.btnCombinationLinks.Click += new System.EventHandler(this.btnCombinationLinks_Click);
            // 
            // FormMaintainProductGroups
            // 
            resources.ApplyResources(this, "$this");
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.btnCombinationLinks);
            this.Controls.Add(this.btnClose);
            this.Controls.Add(this.btnDelete);
            this.Controls.Add(this.btnEdit);
            this.Controls.Add(this.btnAdd);
            this.Controls.Add(this.lvwProductGroups);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "FormMaintainProductGroups";
            this.ShowInTaskbar = false;
            this.ResumeLayout(false);

        }

        /// <summary>
        /// Designer container, disposed in Dispose only when it is not null.
        /// </summary>
        private System.ComponentModel.IContainer components;
        /// <summary>
        /// Holds the product-group rows, each with its clsProductGroup in Tag and one sub-item per
        /// date column plus the type.
        /// </summary>
        private System.Windows.Forms.ListView lvwProductGroups;
        private System.Windows.Forms.ColumnHeader colName;
        private System.Windows.Forms.ColumnHeader colStartQuoteDate;
        private System.Windows.Forms.ColumnHeader colStartOrderDate;
        private System.Windows.Forms.ColumnHeader colStartShipDate;
        private System.Windows.Forms.ColumnHeader colStopQuoteDate;
        private System.Windows.Forms.ColumnHeader colStopOrderDate;
        private System.Windows.Forms.ColumnHeader colStopShipDate;
        private System.Windows.Forms.Button btnAdd;
        private System.Windows.Forms.Button btnEdit;
        private System.Windows.Forms.Button btnDelete;
        private System.Windows.Forms.Button btnClose;
        private System.Windows.Forms.Button btnCombinationLinks;


        #endregion

    }
}
