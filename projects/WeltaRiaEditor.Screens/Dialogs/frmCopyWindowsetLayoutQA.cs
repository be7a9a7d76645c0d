using System.Data.SqlClient;
using System.Drawing;
using System.Windows.Forms;

namespace WeltaRiaEditor
{
    /// <summary>
    /// The copy dialog of the editor's window set layout questions screen: the user picks another window
    /// set, and on OK its layout questions and their answers replace this window set's, over the
    /// tables the layout screens read and write; the dialog then reports OK so the screen reloads.
    /// </summary>
    public class frmCopyWindowsetLayoutQA : Form
    {
        private readonly int iWindowSetID;
        private readonly EditorAppObject m_AO;
        private readonly ComboBox cboWindowSets = new ComboBox { DropDownStyle = ComboBoxStyle.DropDownList };

        public frmCopyWindowsetLayoutQA(int WindowSetID, EditorAppObject AO)
        {
            iWindowSetID = WindowSetID;
            m_AO = AO;
            Text = "Copy Layout Questions From";
            FormBorderStyle = FormBorderStyle.FixedDialog;
            ClientSize = new Size(340, 80);
            cboWindowSets.SetBounds(10, 10, 320, 21);
            using (SqlConnection con = m_AO.GetOpenBrandPPConnection())
            using (SqlCommand cmd = new SqlCommand("select WindowSetID, Name from WindowSets where WindowSetID <> @WindowSetID order by Name", con))
            {
                cmd.Parameters.AddWithValue("@WindowSetID", iWindowSetID);
                using (SqlDataReader rdr = cmd.ExecuteReader())
                    while (rdr.Read())
                        cboWindowSets.Items.Add(new WindowSet { WindowSetID = rdr.GetInt32(0), stext = rdr.IsDBNull(1) ? "" : rdr.GetString(1) });
            }
            var butOK = new Button { Text = "Copy" };
            butOK.SetBounds(170, 45, 75, 23);
            butOK.Click += butOK_Click;
            var butCancel = new Button { Text = "Cancel", DialogResult = DialogResult.Cancel };
            butCancel.SetBounds(255, 45, 75, 23);
            Controls.AddRange(new Control[] { cboWindowSets, butOK, butCancel });
            CancelButton = butCancel;
        }

        /// <summary>Copies the chosen window set's layout questions and answers; with none chosen, nothing happens.</summary>
        private void butOK_Click(object sender, System.EventArgs e)
        {
            if (!(cboWindowSets.SelectedItem is WindowSet source))
                return;
            using (SqlConnection con = m_AO.GetOpenBrandPPConnection())
            using (SqlTransaction tran = con.BeginTransaction())
            using (SqlCommand cmd = new SqlCommand(
                "delete from LayoutQuestionsToAnswers where WindowSetID = @WindowSetID; " +
                "delete from WindowSetsToLayoutQuestions where WindowSetID = @WindowSetID; " +
                "insert into WindowSetsToLayoutQuestions (WindowSetID, DefaultAnswer, QuestionID) select @WindowSetID, DefaultAnswer, QuestionID from WindowSetsToLayoutQuestions where WindowSetID = @SourceID; " +
                "insert into LayoutQuestionsToAnswers (WindowSetID, QuestionID, AnswerID) select @WindowSetID, QuestionID, AnswerID from LayoutQuestionsToAnswers where WindowSetID = @SourceID", con, tran))
            {
                cmd.Parameters.AddWithValue("@WindowSetID", iWindowSetID);
                cmd.Parameters.AddWithValue("@SourceID", source.WindowSetID);
                cmd.ExecuteNonQuery();
                tran.Commit();
            }
            DialogResult = DialogResult.OK;
        }
    }
}
