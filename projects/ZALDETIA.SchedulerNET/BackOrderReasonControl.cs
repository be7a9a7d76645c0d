/*
 * Shows a drop-down of back order reasons plus a free-text comment, and reports changes to the
 * host through the ReasonChanged and CommentChanged events. SetReasons fills the list, always
 * putting a blank entry with ID -1 first. BackOrderReasonID and BackOrderComment read back the
 * user's current choice. Initialize must be called before the search button is clicked, because
 * that button opens a picker dialog that needs the data access object.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using TormeVex.Scheduling;

namespace ZALDETIA.SchedulerNET
{
    public partial class BackOrderReasonControl : UserControl
    {
        private List<BackOrderReason> m_alReasons = new List<BackOrderReason>();
        public event EventHandler ReasonChanged;
        public event EventHandler CommentChanged;
        /// <summary>
        /// Comment text taken when the box gains focus, used as the baseline when it loses focus.
        /// </summary>
        private string m_sCurrentComment;
        private BaseDataAccess m_oDa;

        public BackOrderReasonControl()
        {
            InitializeComponent();
            txtComment.LostFocus += new EventHandler(txtComment_LostFocus);
            txtComment.GotFocus += new EventHandler(txtComment_GotFocus);
        }

        public void Initialize(BaseDataAccess DataAccess)
        {
            m_oDa = DataAccess;
        }

        /// <summary>
        /// Write-only; turns all three input controls on or off together.
        /// </summary>
        public bool Enable
        {
            set
            {
                cboReason.Enabled = value;
                txtComment.Enabled = value;
                btnExploreReasons.Enabled = value;
            }
        }

        public List<BackOrderReason> GetReasons()
        {
            return m_alReasons;
        }

        /// <summary>
        /// Keeps the caller's list itself, so GetReasons returns that same instance; a null list
        /// leaves only the blank entry.
        /// </summary>
        public void SetReasons(List<BackOrderReason> alReasons)
        {
            m_alReasons = alReasons;
            if (cboReason != null)
            {
                cboReason.BeginUpdate();
                cboReason.Items.Clear();
                // Blank placeholder with ID -1, so choosing it reads back as "no reason".
                BackOrderReason boNew = new BackOrderReason();
                boNew.BackOrderReasonID = -1;
                boNew.Reason = " ";
                cboReason.Items.Add(boNew);

                if (m_alReasons != null)
                {
                    foreach (BackOrderReason bo in m_alReasons)
                    {
                        cboReason.Items.Add(bo);
                    }
                }
                cboReason.EndUpdate();
            }
        }

        public int BackOrderReasonID
        {
            get
            {
                // With nothing selected, the ID of a newly constructed reason is returned instead
                // of -1.
                BackOrderReason bo = new BackOrderReason();
                if (cboReason != null && cboReason.SelectedIndex > -1)
                {
                    bo = (BackOrderReason)cboReason.SelectedItem;
                }
                return bo.BackOrderReasonID;
            }
        }

        public string BackOrderComment
        {
            get
            {
                if (txtComment != null)
                {
                    return txtComment.Text;
                }
                else
                {
                    return "";
                }
            }
        }

        private void btnExploreReasons_Click(object sender, EventArgs e)
        {
            if (m_oDa != null)
            {
                FormAddEditBackOrderReasons fBoReasons = new FormAddEditBackOrderReasons();
                fBoReasons.Initialize(m_oDa);

                if (fBoReasons.ShowSelectDialog() == DialogResult.OK)
                {
                    // Matches the picked reason by its exact Reason text; if nothing matches, the
                    // index is -1 and the selection is cleared.
                    cboReason.SelectedIndex = cboReason.FindStringExact(fBoReasons.SelectedBackOrderReason.Reason);
                }
                fBoReasons.Dispose();
            }
            else
            {
                throw new Exception("DataAccess Not Initialized");
            }
        }

        private void cboReason_SelectedIndexChanged(object sender, EventArgs e)
        {
            if (ReasonChanged != null)
            {
                ReasonChanged(sender, e);
            }
        }

        private void txtComment_LostFocus(object sender, EventArgs e)
        {
            if (CommentChanged != null)
            {
                // Trimmed comparison, so edits that only add or remove outer spaces raise no
                // event.
                if (m_sCurrentComment.Trim() != txtComment.Text.Trim())
                {
                    CommentChanged(sender, e);
                }
            }
        }

        private void txtComment_GotFocus(object sender, EventArgs e)
        {
            m_sCurrentComment = txtComment.Text;
        }
    }
}
