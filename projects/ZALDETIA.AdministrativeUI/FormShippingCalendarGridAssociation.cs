/*
 * A dialog for editing, for one client ship address, which shipping calendar applies to each
 * shipping branch. Load builds two combo-box columns from the branch and calendar lookups, then
 * adds one row per stored association, painting red any cell whose id no longer resolves. Shown
 * reports those stale entries once the form is visible. The add and delete buttons change the row
 * count and toggle Submit. Submit checks the rows, maps the displayed names back to ids through
 * the same dictionaries Load filled, writes them as a Records XML string and closes only if the
 * save call reports success.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Text;
using System.Windows.Forms;
using System.Xml;
using TormeVex;
using ZALDETIA.IDataAccess;

namespace ZALDETIA.AdministrativeUI
{
    public partial class FormShippingCalendarGridAssociation : Form
    {
        #region fields and constants

        /// <summary>
        /// Points F1 and the title-bar help button at a fixed topic inside the compiled help file
        /// named below.
        /// </summary>
        private HelpProvider hpHelpProvider;
        private const string HELP_FILE_NAME = @"CalnoVio.chm";
        private const string HELP_FILE_TOPIC = @"CalnoVio/Intro_to_CalnoVio/Introduction_to_CalnoVio.htm";

        /// <summary>
        /// All lookups and the final save go through this object, so it must be usable from
        /// construction until Submit.
        /// </summary>
        private ARemoteDataAccessSQL m_RDA;
        private Guid m_gClientID;
        private Guid m_gClientShipID;
        /// <summary>
        /// Calendar id to display name, filled in Load; its values are the calendar combo items,
        /// and Submit searches it by name to recover the id.
        /// </summary>
        private Dictionary<Guid, string> m_dShippingCalendars;
        /// <summary>
        /// Branch id to display name, filled in Load and searched by name in Submit the same way as
        /// the calendar map.
        /// </summary>
        private Dictionary<Guid, string> m_dShippingBranches;
        /// <summary>
        /// Set in Load; when true, emptying the grid disables Submit again because there is nothing
        /// stored to clear. It stays false if Load returns early for lack of calendars.
        /// </summary>
        private bool m_bBeganWithZeroAssociations;
        /// <summary>
        /// Set in Load when a stored association points at a calendar or branch missing from the
        /// lookups, and read in Shown.
        /// </summary>
        private bool m_bInvalidCalendar;
        private bool m_bInvalidBranch;
        
        /// <summary>
        /// Column indexes; they match the order in which Load adds the branch column and then the
        /// calendar column.
        /// </summary>
        private const int SHIPPING_BRANCH_COL = 0;
        private const int SHIPPING_CALENDAR_COL = 1;
        #endregion

        #region constructors

        /// <summary>
        /// Constructor
        /// </summary>
        public FormShippingCalendarGridAssociation(Icon Icon, ARemoteDataAccessSQL RDA, Guid ClientID, 
            Guid ClientShipID)
        {
            // This call is required by the Windows Form Designer.
            this.InitializeComponent();
            this.Icon = Icon;

            this.hpHelpProvider = new HelpProvider();
            this.HelpButton = true;
            this.hpHelpProvider.HelpNamespace = FormShippingCalendarGridAssociation.HELP_FILE_NAME;
            this.hpHelpProvider.SetHelpKeyword(this, FormShippingCalendarGridAssociation.HELP_FILE_TOPIC);
            this.hpHelpProvider.SetHelpNavigator(this, HelpNavigator.Topic);
            this.hpHelpProvider.SetShowHelp(this, true);

            m_RDA = RDA;
            m_gClientID = ClientID;
            m_gClientShipID = ClientShipID;

            // Appends the client name to the caption set by the designer resources.
            this.Text += m_RDA.GetClientName(ClientID);
        }
        #endregion

        #region events

        /// <summary>
        /// Add a row
        /// </summary>
        private void tsbAddRow_Click(object sender, EventArgs e)
        {
            // Raising RowCount appends one row with both cells null; if it is left blank, Submit
            // skips it.
            this.dgvAssignments.RowCount = dgvAssignments.RowCount + 1;
            btnSubmit.Enabled = true;
            tsbDeleteRow.Enabled = true;
        }

        /// <summary>
        /// Delete a row
        /// </summary>
        private void tsbDeleteRow_Click(object sender, EventArgs e)
        {
            // If no whole row is selected, the row of the first selected cell is selected instead;
            // with nothing selected at all, the click does nothing.
            if (dgvAssignments.SelectedRows.Count == 0)
            {
                if (dgvAssignments.SelectedCells.Count != 0)
                {
                    dgvAssignments.Rows[dgvAssignments.SelectedCells[0].RowIndex].Selected = true;
                }
                else
                {
                    return;
                }
            }
            // Only the first selected row is removed, even when several are selected.
            dgvAssignments.Rows.Remove(dgvAssignments.SelectedRows[0]);
            btnSubmit.Enabled = true;
            // Removing a row changes the stored set, so Submit stays enabled unless the grid is
            // now empty and there was nothing stored to begin with.
            if (dgvAssignments.Rows.Count == 0)
            {
                if (m_bBeganWithZeroAssociations)
                {
                    btnSubmit.Enabled = false;
                }
                tsbDeleteRow.Enabled = false;
            }
        }

        /// <summary>
        /// Save changes
        /// </summary>
        private void btnSubmit_Click(object sender, EventArgs e)
        {
            // Each entry joins a row's cell values with "|", used to detect duplicate branch and
            // calendar pairs.
            List<string> lShippingValues = new List<string>();
            List<ClientShippingCalendarAssociation> lCalendarAssociations = new List<ClientShippingCalendarAssociation>();
            // Row index kept in step with dr, including blank rows that are skipped, so Rows[i]
            // below is the current row.
            int i = 0;

            foreach (DataGridViewRow dr in dgvAssignments.Rows)
            {
                // A row with every cell null is ignored; a row with some cells null and some
                // filled stops the save.
                bool bValueIsNull = false;
                bool bItemContainsData = false;
                foreach (DataGridViewCell cell in dr.Cells)
                {
                    if (cell.Value == null)
                    {
                        bValueIsNull = true;
                    }
                    else
                    {
                        bItemContainsData = true;
                    }
                }

                if (bValueIsNull)
                {
                    //check if the row actually contains data
                    if (bItemContainsData)
                    {
                        //invalid data found
                        MessageBox.Show("The form contains empty values. Please correct before saving.", "Shipping Calendar",
                            MessageBoxButtons.OK, MessageBoxIcon.Error);
                        return;
                    }
                    //otherwise, completely blank row and it can be ignored
                    i++;
                    // A fully blank row is dropped, so it adds nothing to the saved set. This
                    // includes a loaded row whose branch and calendar both failed to resolve,
                    // which therefore gets removed from storage.
                    continue;
                }
                string sTemp = "";
                //if we made it this far, then we have data in the row
                for (int j = 0; j < dr.Cells.Count; j++)
                {
                    // For example, branch North with calendar Standard gives "North|Standard|",
                    // and a second row with the same pair is rejected.
                    sTemp += dr.Cells[j].Value.ToString() + "|";
                }
                if (lShippingValues.Contains(sTemp))
                {
                    MessageBox.Show("The form contains rows with duplicate data. Please correct before saving.", "Shipping Calendar Grids",
                        MessageBoxButtons.OK, MessageBoxIcon.Error);
                    return;
                }
                lShippingValues.Add(sTemp);

                // The id is found by comparing names against the dictionary values; the first
                // matching entry wins. Because the combo items were built from these same values,
                // a picked name normally has a match.
                Guid gBranchID = new Guid();
                string sBranchName = dgvAssignments.Rows[i].Cells[SHIPPING_BRANCH_COL].Value.ToString();
                foreach (KeyValuePair<Guid, string> kvp in m_dShippingBranches)
                {
                    if (kvp.Value == sBranchName)
                    {
                        gBranchID = kvp.Key;
                        break;
                    }
                }
                //now that we know that the combobox item refers to something (otherwise we already returned), get
                //the calendar's id
                Guid gCalendarID = new Guid();
                string sCalendarName = dgvAssignments.Rows[i].Cells[SHIPPING_CALENDAR_COL].Value.ToString();
                foreach (KeyValuePair<Guid, string> kvp in m_dShippingCalendars)
                {
                    if (kvp.Value == sCalendarName)
                    {
                        gCalendarID = kvp.Key;
                        break;
                    }
                }
                // Each association carries the client and ship address from the constructor, plus
                // the resolved calendar and branch ids.
                lCalendarAssociations.Add(new ClientShippingCalendarAssociation(m_gClientID, gCalendarID, gBranchID, m_gClientShipID));
                i++;
            }

            StringBuilder sb = new StringBuilder();
            // The whole batch is written into one Records element, and that XML string is passed
            // to the save call in a single operation.
            XmlWriter xrXmlRecords = XmlWriter.Create(sb, XmlSettingHelper.GetSettings());
            xrXmlRecords.WriteStartElement("Records");

            foreach (ClientShippingCalendarAssociation o in lCalendarAssociations)
            {
                o.GetXMLSerialization(xrXmlRecords);
            }

            //check if we need to write a dummy record 
            if (lCalendarAssociations.Count == 0)
            {
                // When every row was deleted or blank, a lone Record holding only the client id is
                // written, so the Records element is never empty and still names the client.
                xrXmlRecords.WriteStartElement("Record");
                xrXmlRecords.WriteStartAttribute("ClientID");
                xrXmlRecords.WriteValue(m_gClientID.ToString());
                xrXmlRecords.WriteEndAttribute();
                xrXmlRecords.WriteEndElement();
            }

            xrXmlRecords.WriteEndElement();
            xrXmlRecords.Close();
            // The form closes only on a successful save; on failure it stays open with the user's
            // edits intact.
            if (m_RDA.SaveShippingCalendarAssociation(sb.ToString()))
            {
                Close();
            }
            else
            {
                MessageBox.Show("Error saving to database.", "Shipping Calendar", MessageBoxButtons.OK,
                        MessageBoxIcon.Error);
            }
        }

        /// <summary>
        /// Cancel, close window
        /// </summary>
        private void btnCancel_Click(object sender, EventArgs e)
        {
            this.Close();
        }

        /// <summary>
        /// Enable the Submit button if a value has been edited.
        /// </summary>
        private void dgvAssignments_CellValueChanged(object sender, DataGridViewCellEventArgs e)
        {
            // Editing a cell clears any red marker that Load put on it and enables Submit.
            if (dgvAssignments[e.ColumnIndex, e.RowIndex] != null)
            {
                this.dgvAssignments[e.ColumnIndex, e.RowIndex].Style.BackColor = Color.White;
                btnSubmit.Enabled = true;
            }
        }

        /// <summary>
        /// Set up the grid columns and add the existing associations to the grid.
        /// </summary>
        private void FormShippingCalendarGridAssociation_Load(object sender, EventArgs e)

        {
            // Submit starts disabled and is enabled only by adding, deleting or editing rows.
            btnSubmit.Enabled = false;
            // The handler is attached here rather than in the designer, after Submit has been
            // disabled.
            this.dgvAssignments.CellValueChanged += new System.Windows.Forms.DataGridViewCellEventHandler(this.dgvAssignments_CellValueChanged);

            DataGridViewComboBoxColumn dgv_combo_container_kit_allocation = new DataGridViewComboBoxColumn();
            dgv_combo_container_kit_allocation.FlatStyle = FlatStyle.Flat;

            m_dShippingBranches = new Dictionary<Guid, string>();
            ShippingBranchList slbList = m_RDA.GetShippingBranches();
            List<string> lBranchItems = new List<string>();
            foreach (ShippingBranch sb in slbList)
            {
                lBranchItems.Add(sb.Name);
                m_dShippingBranches.Add(sb.ShippingBranchID, sb.Name);
            }
            // Items are sorted by name for display, while the dictionary keeps the id that Submit
            // needs.
            lBranchItems.Sort();
            dgv_combo_container_kit_allocation.Items.AddRange(lBranchItems.ToArray());
            dgv_combo_container_kit_allocation.HeaderText = "Shipping Branch";
            this.dgvAssignments.Columns.Add(dgv_combo_container_kit_allocation);

            dgv_combo_container_kit_allocation = new DataGridViewComboBoxColumn();
            dgv_combo_container_kit_allocation.FlatStyle = FlatStyle.Flat;
            // The returned dictionary is stored as is and becomes the source for both the combo
            // items and the name-to-id lookup in Submit.
            m_dShippingCalendars = m_RDA.LoadAllShippingCalendars();
            List<string> lCalendarsItems = new List<string>();
            foreach (string sValue in m_dShippingCalendars.Values)
            {
                lCalendarsItems.Add(sValue);
            }
            lCalendarsItems.Sort();
            dgv_combo_container_kit_allocation.Items.AddRange(lCalendarsItems.ToArray());
            dgv_combo_container_kit_allocation.HeaderText = "Calendar";
            this.dgvAssignments.Columns.Add(dgv_combo_container_kit_allocation);

            // With no calendars nothing can be assigned, so both row buttons are disabled and the
            // stored associations are never loaded.
            if (m_dShippingCalendars.Count == 0)
            {
                MessageBox.Show("No calendars are available. You must set up the Shipping Calendar Grids before proceeding.", "Shipping Calendar",
                    MessageBoxButtons.OK, MessageBoxIcon.Error);
                tsbAddRow.Enabled = false;
                tsbDeleteRow.Enabled = false;
                return;
            }

            List<ClientShippingCalendarAssociation> lCSCAList = m_RDA.LoadShippingCalendarAssociationByClientShipAddress(m_gClientShipID);
            // Recorded so that deleting every row can tell a real clearing of stored data apart
            // from a form that never had any.
            m_bBeganWithZeroAssociations = (lCSCAList.Count == 0);
            foreach (ClientShippingCalendarAssociation csca in lCSCAList)
            {
                string sBranchName = null;
                string sCalendarName = null;
                //figure out if the branch associated with this entry is in the list of branches fetched above
                //if not(deleted), tell the user
                if (!m_dShippingBranches.ContainsKey(csca.ShippingBranchID))
                {
                    m_bInvalidBranch = true;
                }
                else
                {
                    sBranchName = m_dShippingBranches[csca.ShippingBranchID];
                }

                //figure out if the calendar associated with this entry is in the list of calendars fetched above
                //if not(deleted), tell the user
                if (!m_dShippingCalendars.ContainsKey(csca.ShippingCalendarID))
                {
                    m_bInvalidCalendar = true;
                }
                else
                {
                    sCalendarName = m_dShippingCalendars[csca.ShippingCalendarID];
                }

                // A null name leaves the cell empty, so Submit will reject the row until the user
                // picks a value or deletes it.
                this.dgvAssignments.Rows.Add(new object[] { sBranchName, sCalendarName });
                if (sBranchName == null)
                {
                    // The new row is the last one, so Count minus one addresses it for the red
                    // marker.
                    this.dgvAssignments.Rows[this.dgvAssignments.Rows.Count - 1].Cells[SHIPPING_BRANCH_COL].Style.BackColor = Color.Red;
                }
                if (sCalendarName == null)
                {
                    this.dgvAssignments.Rows[this.dgvAssignments.Rows.Count - 1].Cells[SHIPPING_CALENDAR_COL].Style.BackColor = Color.Red;
                }
            }
        }

        private void FormShippingCalendarGridAssociation_Shown(object sender, EventArgs e)
        {
            // The messages are shown here rather than in Load so they appear after the form is
            // visible, and each appears at most once however many rows are stale.
            if (m_bInvalidBranch)
            {
                MessageBox.Show("A shipping branch assignment is no longer valid.", "Shipping Calendar",
                    MessageBoxButtons.OK, MessageBoxIcon.Error);
            }
            if (m_bInvalidCalendar)
            {
                MessageBox.Show("A calendar assignment is no longer valid.", "Shipping Calendar",
                    MessageBoxButtons.OK, MessageBoxIcon.Error);
            }
        }
        #endregion
    }
}
