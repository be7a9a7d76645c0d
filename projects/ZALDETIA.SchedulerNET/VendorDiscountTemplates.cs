/*
 * Adds vendor discount template calls to BaseDataAccess and a form that edits one template's
 * filters. The template ID goes to GetVendorDiscountTemplateFilters, and the returned table is
 * bound to the grid. On OK the pending edits are committed and the table goes back through
 * SaveRows, which runs the save procedure once per added or changed row, passing every column as a
 * named parameter. Initialize must run before the form is shown, because Accept uses the data
 * access and table that Initialize stores.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.Drawing;
using System.Windows.Forms;
using TormeVex.Purchasing;

namespace ZALDETIA.SchedulerNET
{
    /// <summary>The vendor discount templates' calls.</summary>
    public partial class BaseDataAccess
    {
        public virtual DataTable GetVendorDiscountTemplates()
        {
            return Query("GetVendorDiscountTemplates");
        }

        /// <summary>Sends each added or changed template (deleted ones carry IsDeleted) with its columns as parameters.</summary>
        public virtual void SaveVendorDiscountTemplates(DataTable Templates)
        {
            SaveRows("SaveVendorDiscountTemplates", Templates);
        }

        public virtual DataTable GetVendorDiscountTemplateFilters(int TemplateID)
        {
            return Query("GetVendorDiscountTemplateFilters", "@VendorDiscountTemplateID", TemplateID);
        }

        public virtual void SaveVendorDiscountTemplateFilters(DataTable Filters)
        {
            SaveRows("SaveVendorDiscountTemplateFilters", Filters);
        }

        private void SaveRows(string Procedure, DataTable Rows)
        {
            // Each row gets its own Execute call, so an error thrown for one row leaves the
            // earlier rows already sent.
            foreach (DataRow row in Rows.Rows)
            {
                // Only Added and Modified rows reach the procedure. Deleted rows are skipped here,
                // and DataRow's indexer would throw on a deleted row's current values.
                if (row.RowState == DataRowState.Unchanged || row.RowState == DataRowState.Deleted)
                    continue;
                // The array alternates name and value. For columns ID and Name on a row (5, "Net
                // 30"), it is ["@ID", 5, "@Name", "Net 30"].
                List<object> parameters = new List<object>();
                foreach (DataColumn column in Rows.Columns)
                {
                    parameters.Add("@" + column.ColumnName);
                    // A null read from the row is sent as DBNull.Value.
                    parameters.Add(row[column] ?? DBNull.Value);
                }
                Execute(Procedure, parameters.ToArray());
            }
        }
    }

    /// <summary>
    /// The filters of one vendor discount template (which item masters it applies to), written from its
    /// callers: a grid of the template's filter rows; OK saves the added and changed ones.
    /// </summary>
    public class FormVendorDiscountTemplateFilters : Form
    {
        private readonly DataGridView dgvFilters = new DataGridView { Dock = DockStyle.Fill };
        private BaseDataAccess m_oDataAccess;
        private DataTable m_oFilters;
        private int m_iTemplateID;

        public FormVendorDiscountTemplateFilters()
        {
            Text = "Vendor Discount Template Filters";
            Size = new Size(700, 400);
            FlowLayoutPanel buttons = new FlowLayoutPanel { Dock = DockStyle.Bottom, FlowDirection = FlowDirection.RightToLeft, Height = 35 };
            Button cancel = new Button { Text = "Cancel", DialogResult = DialogResult.Cancel };
            Button ok = new Button { Text = "OK" };
            ok.Click += (sender, e) => Accept();
            buttons.Controls.Add(cancel);
            buttons.Controls.Add(ok);
            Controls.Add(dgvFilters);
            Controls.Add(buttons);
            CancelButton = cancel;
        }

        /// <summary>
        /// Stores the data access and loads the template's filter rows. Accept depends on both, so
        /// this must be called before OK is pressed.
        /// </summary>
        public void Initialize(BaseDataAccess DataAccess, Icon Icon, int TemplateID)
        {
            this.Icon = Icon;
            m_oDataAccess = DataAccess;
            m_iTemplateID = TemplateID;
            m_oFilters = m_oDataAccess.GetVendorDiscountTemplateFilters(TemplateID);
            // Sets a default only when the procedure returns this column, so grid rows added by
            // the user get the current template's ID without typing it.
            if (m_oFilters.Columns.Contains("VendorDiscountTemplateID"))
                m_oFilters.Columns["VendorDiscountTemplateID"].DefaultValue = TemplateID;
            dgvFilters.DataSource = m_oFilters;
            // Alternate rows take the colour from the scheduler configuration.
            dgvFilters.AlternatingRowsDefaultCellStyle.BackColor = m_oDataAccess.SchedulerConfiguration.AlternateRowColor;
        }

        private void Accept()
        {
            // Commits the cell still being edited in the grid. row.EndEdit then commits any
            // pending row edit, so its RowState shows Added or Modified before SaveRows filters on
            // it.
            dgvFilters.EndEdit();
            foreach (DataRow row in m_oFilters.Rows)
                if (row.RowState != DataRowState.Deleted)
                    row.EndEdit();
            m_oDataAccess.SaveVendorDiscountTemplateFilters(m_oFilters);
            // The OK button has no DialogResult of its own, so the result is set here, after the
            // save. If the save throws, the form stays open.
            DialogResult = DialogResult.OK;
            Close();
        }
    }
}
