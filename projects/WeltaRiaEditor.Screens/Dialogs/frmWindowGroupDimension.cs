using System.Data.SqlClient;
using System.Drawing;
using System.Windows.Forms;

namespace WeltaRiaEditor
{
    /// <summary>
    /// The window group's dimensions, which the editor's window group screen opens for its group: the
    /// dimensions of the WindowGroupDimensions table (read as the window dimension list reads its
    /// own), each opened in the window group dimension answers screen for this group.
    /// </summary>
    public class frmWindowGroupDimension : Form
    {
        private readonly int iWindowGroupID;
        private readonly EditorAppObject m_AO;
        private readonly ListBox lstDimensions = new ListBox();

        public frmWindowGroupDimension(int WindowGroupID, EditorAppObject AO)
        {
            iWindowGroupID = WindowGroupID;
            m_AO = AO;
            if (m_AO.AppIcon != null)
                Icon = m_AO.AppIcon;
            Text = "Window Group Dimensions";
            ClientSize = new Size(320, 360);
            using (SqlConnection con = m_AO.GetOpenBrandPPConnection())
            using (SqlCommand cmd = new SqlCommand("select DimensionID, DisplayName from WindowGroupDimensions order by DisplayName", con))
            using (SqlDataReader dr = cmd.ExecuteReader())
                while (dr.Read())
                    lstDimensions.Items.Add(new Dimension { DimensionID = dr.GetGuid(0), dname = dr.GetString(1) });
            lstDimensions.SetBounds(10, 10, 300, 305);
            lstDimensions.DoubleClick += butEdit_Click;
            var butEdit = new Button { Text = "Edit" };
            butEdit.SetBounds(150, 325, 75, 23);
            butEdit.Click += butEdit_Click;
            var butClose = new Button { Text = "Close", DialogResult = DialogResult.OK };
            butClose.SetBounds(235, 325, 75, 23);
            Controls.AddRange(new Control[] { lstDimensions, butEdit, butClose });
            CancelButton = butClose;
        }

        private void butEdit_Click(object sender, System.EventArgs e)
        {
            if (lstDimensions.SelectedItem is Dimension dimension)
                using (var dlg = new frmWindowGroupDimensionQsToAs(dimension, iWindowGroupID, m_AO))
                    dlg.ShowDialog(this);
        }
    }
}
