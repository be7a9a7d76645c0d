using System;
using System.Data;
using System.Data.SqlClient;
using System.Drawing;
using System.Windows.Forms;

namespace WeltaRiaEditor
{
    /// <summary>
    /// A window standard group's rules, which the editor's FormWindowStandardGroups opens after adding a
    /// group and on Edit: the window's questions and dimensions, ticked where the group holds them
    /// (`WindowStandardGroupToQuestion`, `WindowStandardGroupToDimension`, the tables WeltaRia.Data reads for
    /// the group), OK saving the ticked set over the brand's catalog connection; Wrapping Questions
    /// opens the editor's frmWindowStandardWrappingQuestions for the group's wrap ID. Written
    /// from its callers and the tables beside it.
    /// </summary>
    public class FormAddWindowStandardGroup : Form
    {
        private readonly int iWindowID;
        private readonly int iWrapID;
        private readonly Guid gGroupID;
        private readonly EditorAppObject m_AO;
        private readonly CheckedListBox lstItems = new CheckedListBox { CheckOnClick = true };

        /// <summary>One list entry: a question or a dimension and the link table it is saved in.</summary>
        private class GroupItem
        {
            public string Table;
            public string Column;
            public Guid ID;
            public string Text;
            public override string ToString() { return Text; }
        }

        public FormAddWindowStandardGroup(int WindowID, EditorAppObject AO, Guid GroupID, string GroupName, int WrapID)
        {
            iWindowID = WindowID;
            iWrapID = WrapID;
            gGroupID = GroupID;
            m_AO = AO;
            if (m_AO.AppIcon != null)
                Icon = m_AO.AppIcon;
            Text = "Window Standard Group - " + GroupName;
            ClientSize = new Size(420, 380);
            lstItems.SetBounds(10, 10, 400, 325);
            Controls.Add(lstItems);
            AddButton("Wrapping Questions", 10, 130, (s, e) => new frmWindowStandardWrappingQuestions(iWrapID, m_AO, gGroupID).ShowDialog(this));
            AcceptButton = AddButton("OK", 250, 75, butOK_Click);
            CancelButton = AddButton("Cancel", 335, 75, (s, e) => DialogResult = DialogResult.Cancel);
            using (SqlConnection conn = m_AO.GetOpenBrandPPConnection())
            {
                LoadItems(conn, "select WindowsToQuestions.QuestionID, Questions.DisplayName from WindowsToQuestions " +
                    "inner join Questions on Questions.QuestionID = WindowsToQuestions.QuestionID " +
                    "where WindowsToQuestions.WindowID = @WindowID order by Questions.DisplayName",
                    "WindowStandardGroupToQuestion", "QuestionID");
                LoadItems(conn, "select WindowsToDimensions.DimensionID, WindowDimensions.DisplayName from WindowsToDimensions " +
                    "inner join WindowDimensions on WindowDimensions.DimensionID = WindowsToDimensions.DimensionID " +
                    "where WindowsToDimensions.WindowID = @WindowID order by WindowDimensions.DisplayName",
                    "WindowStandardGroupToDimension", "DimensionID");
            }
        }

        private Button AddButton(string text, int left, int width, EventHandler click)
        {
            var button = new Button { Text = text };
            button.SetBounds(left, 345, width, 23);
            button.Click += click;
            Controls.Add(button);
            return button;
        }

        private void LoadItems(SqlConnection conn, string sql, string table, string column)
        {
            DataTable items = Fill(conn, sql, "@WindowID", iWindowID);
            DataTable linked = Fill(conn, "select " + column + " from " + table + " where GroupID = @GroupID", "@GroupID", gGroupID);
            foreach (DataRow row in items.Rows)
            {
                var item = new GroupItem { Table = table, Column = column, ID = (Guid)row[0], Text = Convert.ToString(row[1]) };
                lstItems.Items.Add(item, linked.Select(column + " = '" + item.ID + "'").Length > 0);
            }
        }

        private static DataTable Fill(SqlConnection conn, string sql, string name, object value)
        {
            var table = new DataTable();
            using (SqlCommand cmd = new SqlCommand(sql, conn))
            {
                cmd.Parameters.AddWithValue(name, value);
                new SqlDataAdapter(cmd).Fill(table);
            }
            return table;
        }

        /// <summary>Replaces the group's saved questions and dimensions with the ticked ones.</summary>
        private void butOK_Click(object sender, EventArgs e)
        {
            using (SqlConnection conn = m_AO.GetOpenBrandPPConnection())
            {
                foreach (string table in new[] { "WindowStandardGroupToQuestion", "WindowStandardGroupToDimension" })
                    Execute(conn, "delete from " + table + " where GroupID = @GroupID", Guid.Empty);
                foreach (GroupItem item in lstItems.CheckedItems)
                    Execute(conn, "insert into " + item.Table + " (GroupID, " + item.Column + ") values (@GroupID, @ID)", item.ID);
            }
            DialogResult = DialogResult.OK;
        }

        private void Execute(SqlConnection conn, string sql, Guid id)
        {
            using (SqlCommand cmd = new SqlCommand(sql, conn))
            {
                cmd.Parameters.AddWithValue("@GroupID", gGroupID);
                cmd.Parameters.AddWithValue("@ID", id);
                cmd.ExecuteNonQuery();
            }
        }
    }
}
