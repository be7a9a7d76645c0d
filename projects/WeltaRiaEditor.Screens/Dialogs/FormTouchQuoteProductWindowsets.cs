using System.Collections.Generic;
using System.Data.SqlClient;
using System.Drawing;
using System.Windows.Forms;

namespace WeltaRiaEditor
{
    /// <summary>
    /// The window set chooser that the editor's touch quote product screen opens: the brand's window sets
    /// (read as the inclusion screens read them), the product's own checked; on OK, Windowsets
    /// holds the IDs of the checked ones.
    /// </summary>
    public class FormTouchQuoteProductWindowsets : Form
    {
        private readonly CheckedListBox clbWindowsets = new CheckedListBox();

        public FormTouchQuoteProductWindowsets(Icon icon, EditorAppObject appObject, HashSet<int> windowsets)
        {
            Icon = icon;
            Text = "Window Sets";
            ClientSize = new Size(320, 400);
            using (SqlConnection con = appObject.GetOpenBrandPPConnection())
            using (SqlCommand cmd = new SqlCommand("select WindowSetID, Name from WindowSets order by Name", con))
            using (SqlDataReader rdr = cmd.ExecuteReader())
            {
                while (rdr.Read())
                {
                    var ws = new WindowSet { WindowSetID = rdr.GetInt32(0), stext = rdr.IsDBNull(1) ? "" : rdr.GetString(1) };
                    clbWindowsets.Items.Add(ws, windowsets.Contains(ws.WindowSetID));
                }
            }
            clbWindowsets.CheckOnClick = true;
            clbWindowsets.SetBounds(10, 10, 300, 345);
            clbWindowsets.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right;
            var butOK = new Button { Text = "OK", DialogResult = DialogResult.OK, Anchor = AnchorStyles.Bottom | AnchorStyles.Right };
            butOK.SetBounds(150, 365, 75, 23);
            var butCancel = new Button { Text = "Cancel", DialogResult = DialogResult.Cancel, Anchor = AnchorStyles.Bottom | AnchorStyles.Right };
            butCancel.SetBounds(235, 365, 75, 23);
            Controls.AddRange(new Control[] { clbWindowsets, butOK, butCancel });
            AcceptButton = butOK;
            CancelButton = butCancel;
        }

        /// <summary>The IDs of the checked window sets.</summary>
        public HashSet<int> Windowsets
        {
            get
            {
                var ids = new HashSet<int>();
                foreach (WindowSet ws in clbWindowsets.CheckedItems)
                    ids.Add(ws.WindowSetID);
                return ids;
            }
        }
    }
}
