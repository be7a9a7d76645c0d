using System;
using System.Collections.Generic;
using System.Data;
using System.Windows.Forms;

using TormeVex.Purchasing;

namespace ZALDETIA.SchedulerNET
{
    /// <summary>The variance reasons of the revised purchase order's lines (purchased parts groups).</summary>
    public partial class FormPurchaseOrderVariance
    {
        private List<PurchasedPartsGroup> m_alGroups;
        private bool m_bAllowDeletion;

        /// <summary>Set when OK changed a line's variance reason or comment.</summary>
        public bool IsDirty { get; private set; }

        public void Initialize(DataTable dtAvailableReasons, List<PurchasedPartsGroup> Groups, SchedulerConfiguration oConfig, bool AllowDeletion)
        {
            this.Initialize(dtAvailableReasons, new List<PurchasedPart>(), oConfig);
            m_alGroups = Groups;
            m_bAllowDeletion = AllowDeletion;
            foreach (PurchasedPartsGroup group in Groups)
            {
                int index = this.dgvReasons.Rows.Add();
                DataGridViewRow row = this.dgvReasons.Rows[index];
                row.Cells["chLineNumber"].Value = group.PartOrder;
                row.Cells["chPartCode"].Value = group.PartCode;
                row.Cells["chQuantity"].Value = group.Quantity;
                row.Cells["chReceivedQty"].Value = group.PreviousQuantityReceived + group.QuantityReceived;
                if (group.VarianceReasonID != 0)
                {
                    int reasonIndex = this.GetReasonIndexByID(group.VarianceReasonID.ToString());
                    row.Cells["chReasonType"].Value = this.m_dtAvailableReasons.Rows[reasonIndex]["VarianceName"].ToString();
                    row.Cells["chReasonDescription"].Value = this.m_dtAvailableReasons.Rows[reasonIndex]["Description"].ToString();
                    row.Cells["chComment"].Value = group.VarianceComment;
                }
            }
        }

        /// <summary>
        /// Writes each row's reason and comment to its line. An empty reason clears the line's
        /// reason only when deletion is allowed; otherwise every line must keep a reason.
        /// </summary>
        private void AcceptGroups()
        {
            for (int i = 0; i < this.dgvReasons.Rows.Count; i++)
            {
                if (!m_bAllowDeletion && Convert.ToString(this.dgvReasons.Rows[i].Cells["chReasonType"].Value).Length == 0)
                {
                    MessageBox.Show(this, "Please choose a variance reason for line " + Convert.ToString(this.dgvReasons.Rows[i].Cells["chLineNumber"].Value) + ".",
                        this.Text, MessageBoxButtons.OK, MessageBoxIcon.Warning);
                    return;
                }
            }
            for (int i = 0; i < this.dgvReasons.Rows.Count; i++)
            {
                PurchasedPartsGroup group = m_alGroups[i];
                string reason = Convert.ToString(this.dgvReasons.Rows[i].Cells["chReasonType"].Value);
                int reasonID = 0;
                if (reason.Length > 0)
                {
                    DataRow reasonRow = this.m_dtAvailableReasons.Rows[this.GetReasonIndexByValue(reason)];
                    reasonID = Convert.ToInt32(reasonRow["VarianceTypeID"]);
                    group.VarianceName = reason;
                    group.VarianceDescription = Convert.ToString(reasonRow["Description"]);
                }
                string comment = Convert.ToString(this.dgvReasons.Rows[i].Cells["chComment"].Value);
                if (reasonID != group.VarianceReasonID || comment != group.VarianceComment)
                {
                    IsDirty = true;
                }
                group.VarianceReasonID = reasonID;
                group.VarianceComment = comment;
            }
            base.DialogResult = DialogResult.OK;
        }
    }
}
