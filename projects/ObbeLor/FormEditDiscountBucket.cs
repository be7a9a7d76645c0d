/*
 * Edits a DiscountBucket passed in by the caller: its values are shown in text boxes and date
 * pickers, and on OK the entered values are written back into that same object. The caller reads
 * the object after ShowDialog returns OK. Cancel leaves the object unchanged.
 */
using System;
using System.Data.SqlClient;
using System.Windows.Forms;
using System.Windows.Forms.Integration;
using System.Drawing;
using System.Reflection;
using TormeVex;

using PrineDex;
using ObbeLor.ViewModels;

namespace ObbeLor
{
    public partial class FormEditDiscountBucket : Form
    {
        #region Constants

        private string m_sConnectionString = string.Empty;
        private DiscountBucket m_ODB = null;

        #endregion Constants


        #region Constructor

        public FormEditDiscountBucket(DiscountBucket DB , string connectionString, Icon applicationIcon)
        {
            InitializeComponent();

            // These are assigned before Initialize because it reads m_ODB to fill the controls.
            m_sConnectionString = connectionString;
            m_ODB = DB;

            Icon = applicationIcon;
            Initialize();
        }

        #endregion Constructor

        #region Event Handlers

        private void butOK_Click(object sender, EventArgs e)
        {
            if (VerifyEntry())
            {
                m_ODB.Name = txtName.Text;
                // Text that fails to parse sets the field to 0; for example, "abc" in the low box
                // stores 0, which the list form saves as NULL.
                float.TryParse(txtLowValue.Text, out m_ODB.LowThreshold);
                float.TryParse(txtHighValue.Text, out m_ODB.HighThreshold);
                if (cbUseDateRange.Checked)
                {
                    // The dates are parsed back from the pickers' displayed text.
                    DateTime.TryParse(dtStartDate.Text, out m_ODB.StartDate);
                    DateTime.TryParse(dtEndDate.Text, out m_ODB.EndDate);
                }
                else
                {
                    // MinValue means no date range, and the list form writes it as NULL.
                    m_ODB.StartDate = DateTime.MinValue;
                    m_ODB.EndDate = DateTime.MinValue;
                }

                float.TryParse(txtAmount.Text, out m_ODB.DiscountPercent);

                this.DialogResult = DialogResult.OK;
            }
        }

        void butCancel_Click(object sender, EventArgs e)
        {
            this.DialogResult = DialogResult.Cancel;
        }

        private void cbUseDateRange_CheckedChanged(object sender, EventArgs e)
        {
            if (cbUseDateRange.Checked)
            {
                dtStartDate.Enabled = true;
                dtEndDate.Enabled = true;
            }
            else
            {
                dtStartDate.Enabled = false;
                dtEndDate.Enabled = false;
            }
        }

        #endregion

        private void Initialize()
        {
            // Controls are filled only for a bucket with a positive ID; otherwise they keep their
            // designer values. The copy action in the list form relies on this by passing the
            // source ID.
            if(m_ODB.DiscountBucketID > 0)
            {
                // An empty name is skipped, which leaves the box blank.
                if(m_ODB.Name != string.Empty)
                {
                    txtName.Text = m_ODB.Name;
                }

                txtLowValue.Text = m_ODB.LowThreshold.ToString();
                txtHighValue.Text = m_ODB.HighThreshold.ToString();

                if(m_ODB.StartDate != System.DateTime.MinValue)
                {
                    dtStartDate.Text = m_ODB.StartDate.ToString();
                }
                if(m_ODB.EndDate != System.DateTime.MinValue)
                {
                    dtEndDate.Text = m_ODB.EndDate.ToString();
                }

                txtAmount.Text = m_ODB.DiscountPercent.ToString();

                // The range counts as off only when both dates are unset; one set date turns it
                // on.
                if((m_ODB.StartDate == System.DateTime.MinValue) && (m_ODB.EndDate == System.DateTime.MinValue))
                {
                    // Enabled is set here as well because CheckedChanged fires only when the value
                    // actually changes.
                    cbUseDateRange.Checked = false;
                    dtStartDate.Enabled = false;
                    dtEndDate.Enabled = false;
                }
                else
                {
                    cbUseDateRange.Checked = true;
                    dtStartDate.Enabled = true;
                    dtEndDate.Enabled = true;
                }
            }

        }

        private bool VerifyEntry()
        {
            bool bRetVal = false;

            // Only a non-empty name is required; the numbers and dates are not checked.
            if (txtName.Text.Length > 0)
            {
                bRetVal = true;
            }
            else
            {     
                ZALDETIABox.Show("Please enter a name for this discount bucket.", "Missing Data");
            }

            return bRetVal;
        }
    }
}
