using System;
using System.Data;
using System.Windows.Forms;
using System.Collections.Generic;

namespace WeltaRiaEditor
{
    public partial class frmNFRCRatings : Form
    {
        // The primary constructor of this form.
        public frmNFRCRatings(EditorAppObject OA, bool UseDynamicNFRCRatings)
        {
            this.InitializeComponent();
            m_OA = OA;
            this.btnDelete.Tag = true;       // When true, deletes selected rows; when false, undeletes selected rows.
            this.btnSelectAllRatings.Tag = true;  // When true, selects all rows; when false, clears all rows.
            this.btnClearAllRatings.Tag = false;
            this.m_bUseDynamicNFRCRatings = UseDynamicNFRCRatings;
            igNFRCRatings.AfterCommitEdit += new TenTec.Windows.iGridLib.iGAfterCommitEditEventHandler(this.igNFRCRaitings_AfterCommitEdit);
            igNFRCRatings.AutoWidthColMode = TenTec.Windows.iGridLib.iGAutoWidthColMode.HeaderAndCells;
            this.cboPageSize.SelectedIndex = 0;
            this.cboProductLine.DataSource = m_OA.DataAccess.GetAllCPDValues(false);
            if (this.cboProductLine.Items.Count > 0)
            {
                this.cboProductLine.SelectedIndex = 0;
            }
            igNFRCRatings.BeforeContentsSorted += this.igNFRCRaitings_BeforeContentsSorted;
            ((Control)igNFRCRatings).KeyDown += this.igNFRCRatings_KeyDown;
            igNFRCRatings.RowSelectionInCellMode = TenTec.Windows.iGridLib.iGRowSelectionInCellModeTypes.MultipleRows;
            igNFRCRatings.RowMode = true;
            cboProductLine.KeyUp += cboProductLine_KeyUp;
        }

        EditorAppObject m_OA;
        DataTable m_CurrentData;
        int m_CurrentPage = 1;
        int m_PageSize;
        int m_TotalPages;
        bool m_bUseDynamicNFRCRatings;
        public HashSet<string> CPDProductLinesModified = new HashSet<string>();

        private Dictionary<int, SortOrder> SortDictionary
        {
            get
            {
                // Record previous sort state for this page.
                var oldDictionary = new Dictionary<int, SortOrder>();
                for (int i = 0; i < igNFRCRatings.SortObject.Count; i++)
                {
                    SortOrder order = SortOrder.None;
                    switch (igNFRCRatings.SortObject[i].SortOrder)
                    {
                        case TenTec.Windows.iGridLib.iGSortOrder.Ascending:
                            order = SortOrder.Ascending;
                            break;
                        case TenTec.Windows.iGridLib.iGSortOrder.Descending:
                            order = SortOrder.Descending;
                            break;
                    }
                    oldDictionary.Add(igNFRCRatings.SortObject[i].ColIndex, order);
                }
                return oldDictionary;
            }
            set
            {
                foreach (var key in value.Keys)
                    igNFRCRatings.SortObject.Add(key, value[key] == System.Windows.Forms.SortOrder.Ascending ? TenTec.Windows.iGridLib.iGSortOrder.Ascending : TenTec.Windows.iGridLib.iGSortOrder.Descending);
            }
        }

        private void cboProductLine_KeyUp(object sender, KeyEventArgs e)
        {
            if (e.KeyCode == Keys.Enter)
            {
                LoadNFRCRatings();
            }
        }

        // On space press, toggle the check state of all selected rows; they are unchecked only if all of them were checked.
        private void igNFRCRatings_KeyDown(object sender, KeyEventArgs e)
        {
            if (e.KeyCode == Keys.Space)
            {
                bool checkedState = true;
                foreach (TenTec.Windows.iGridLib.iGRow r in igNFRCRatings.SelectedRows)
                {
                    checkedState &= (bool)r.Cells[0].Value;
                }
                foreach (TenTec.Windows.iGridLib.iGRow r in igNFRCRatings.SelectedRows)
                {
                    DataRow dr;
                    if (m_bUseDynamicNFRCRatings)
                    {
                        dr = m_CurrentData.Rows.Find(new object[] { r.Cells[1].Value, r.Cells[2].Value });
                    }
                    else
                    {
                        dr = m_CurrentData.Rows.Find(r.Cells[1].Value);
                    }
                    dr[0] = !checkedState;
                    r.Cells[0].Value = dr[0];
                }
            }
        }

        private void igNFRCRaitings_BeforeContentsSorted(object sender, EventArgs e)
        {
            var oldDict = this.SortDictionary;

            // Redisplay the current page with the datatable sorted by the grid's sort state.
            if (oldDict.Count > 0)
                this.SetPage(m_PageSize, m_CurrentPage, oldDict);

            // Restore the grid's sort state.
            this.SortDictionary = oldDict;
        }

        private void btnClose_Click(object sender, EventArgs e)
        {
            this.Close();
        }

        private void btnNext_Click(object sender, EventArgs e)
        {
            // If there is data, and we're not on the last page...
            if ((m_CurrentData != null) && (m_CurrentPage < m_TotalPages))
            {
                m_CurrentPage++;
                this.SetPage();
            }
        }

        private void btnPrev_Click(object sender, EventArgs e)
        {
            // If we're not on the first page...
            if (m_CurrentPage > 1)
            {
                m_CurrentPage--;
                this.SetPage();
            }
        }

        private void cboPageSize_SelectedIndexChanged(object sender, EventArgs e)
        {
            this.SetPage();
        }

        private void cboProductLine_SelectedIndexChanged(object sender, EventArgs e)
        {
            LoadNFRCRatings();
        }

        private void btnSelectOrClearAllRatings_Click(object sender, EventArgs e)
        {
            if (this.igNFRCRatings.Rows.Count > 0)
            {
                SetSelectedRows(Convert.ToBoolean(((Button)sender).Tag));
                SetPage();
            }
        }

        private void m_CurrentData_ColumnChanged(object sender, DataColumnChangeEventArgs e)
        {
            e.Row.AcceptChanges();
            SetDeleteButtonEnabled(e.Row.Table);
        }

        /// <summary>
        /// Copy the edited check state from the iGrid to the datatable.
        /// </summary>
        private void igNFRCRaitings_AfterCommitEdit(object sender, TenTec.Windows.iGridLib.iGAfterCommitEditEventArgs e)
        {
            DataRow dr;
            if (m_bUseDynamicNFRCRatings)
            {
                dr = m_CurrentData.Rows.Find(new object[] { igNFRCRatings.Rows[e.RowIndex].Cells[1].Value, igNFRCRatings.Rows[e.RowIndex].Cells[2].Value });
            }
            else
            {
                dr = m_CurrentData.Rows.Find(igNFRCRatings.Rows[e.RowIndex].Cells[1].Value);
            }
            dr[0] = igNFRCRatings.Rows[e.RowIndex].Cells[0].Value;
        }

        /// <summary>
        /// Delete or undelete the ticked rows.
        /// </summary>
        private void btnDeleteOrUndelete_Click(object sender, EventArgs e)
        {
            // If we have ticked rows...
            if ((m_CurrentData != null) && (m_CurrentData.Select("X=true").Length != 0))
            {
                // Make datamapper call.
                m_OA.DataAccess.DeleteOrUndeleteNFRCRecords(m_CurrentData, m_bUseDynamicNFRCRatings, false, Convert.ToBoolean(((Button)sender).Tag), CPDProductLinesModified);

                // Redisplay the current page.
                SetPage();
            }
        }

        /// <summary>
        /// Given a product line, retrieve and display data.
        /// </summary>
        private void LoadNFRCRatings()
        {
            if (m_CurrentData != null)
                m_CurrentData.ColumnChanged -= m_CurrentData_ColumnChanged;

            // Load data.
            m_CurrentData = m_OA.DataAccess.GetNFRCRatingsForProductLine(cboProductLine.Text, m_bUseDynamicNFRCRatings, false);
            m_CurrentData.ColumnChanged += m_CurrentData_ColumnChanged;
            if (m_bUseDynamicNFRCRatings)
            {
                m_CurrentData.PrimaryKey = new[] { m_CurrentData.Columns[1], m_CurrentData.Columns[2] };
            }
            else
            {
                m_CurrentData.PrimaryKey = new[] { m_CurrentData.Columns[1] };
            }

            // Set all but the check column read-only.
            DataColumn editableColumn = m_CurrentData.Columns[0];
            editableColumn.Caption = "";
            foreach (DataColumn dc in m_CurrentData.Columns)
            {
                if (dc != editableColumn)
                    dc.ReadOnly = true;
            }

            // Reset view state, and display data.
            m_CurrentPage = 1;
            SetSelectedRows(false);
            SetPage();
        }

        /// <summary>
        /// Set all rows to checked, or unchecked.
        /// </summary>
        /// <param name="Checked"></param>
        private void SetSelectedRows(bool Checked)
        {
            // Set the check state of all rows in the datatable.
            if (m_CurrentData != null)
                m_CurrentData.ColumnChanged -= m_CurrentData_ColumnChanged;

            foreach (DataRow dr in m_CurrentData.Rows)
                dr[0] = Checked ? 1 : 0;

            m_CurrentData.ColumnChanged += m_CurrentData_ColumnChanged;

            SetDeleteButtonEnabled(m_CurrentData);
        }

        /// <summary>
        /// Set whether "delete" is available, and what the label above states.
        /// </summary>
        private void SetDeleteButtonEnabled(DataTable DataTable)
        {
            // Are there any ticked rows?
            int count = DataTable.Select("X=true").Length;
            btnDelete.Enabled = count > 0;

            // Update label for how many rows have been ticked.
            string label = null;
            if (count > 0)
            {
                int totalCount = DataTable.Rows.Count;
                label = string.Format("{0} of {1} Rows Selected", count, totalCount);
            }
            else
                label = "No rows selected";
            lblSelected.Text = label;
        }

        /// <summary>
        /// Set the iGrid to display page after page, showing N items at a time.
        /// </summary>
        private void SetPage()
        {
            // Update size of a page.
            int.TryParse(cboPageSize.Text, out m_PageSize);

            // If we have data...
            if (m_CurrentData != null)
            {
                // Compute the number of pages.
                m_TotalPages = (int)Math.Ceiling((float)m_CurrentData.Rows.Count / m_PageSize);
                if (m_CurrentPage > m_TotalPages)
                    m_CurrentPage = m_TotalPages;

                // Update the currently-displayed page.
                lblPage.Text = "Page " + m_CurrentPage + " of " + m_TotalPages;

                // Wait for the UI to update.
                System.Windows.Forms.Application.DoEvents();

                var sortDict = SortDictionary;

                // Display specified page.
                SetPage(m_PageSize, m_CurrentPage, sortDict);

                this.SortDictionary = sortDict;
            }
        }

        private void SetPage(int PageSize, int PageNumber, Dictionary<int, SortOrder> SortList)
        {
            // If we have data...
            if (m_CurrentData != null)
            {
                // Display specified page.
                var dataToSet = CommonLibrary.DatatableExtensions.GetDataPage(m_CurrentData, PageSize, PageNumber, SortList);

                igNFRCRatings.FillWithData(dataToSet);

                // Width of 25 is all the checkbox requires, due to its rather small size.
                igNFRCRatings.Cols[0].Width = 25;

                // Expand other headers.
                igNFRCRatings.Cols.AutoWidth();

                SetDeleteButtonEnabled(m_CurrentData);
            }

        }
    }
}
