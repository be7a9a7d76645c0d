/*
 * Lets the user pick which answers one question offers for one grille pattern, using two
 * multi-select lists of Answer objects: the left list holds answers not yet assigned, and the
 * right list holds those already linked to this GPI and question in GrillePatternQuestionToAnswer.
 * The constructor lays out the controls and then calls Initialize, which fills both lists from one
 * brand connection. The arrow buttons only move items between the lists in memory. Nothing reaches
 * the database until Save, which rewrites the question's links from the right list. Close saves
 * nothing, so moves that were never saved are lost.
 */
using System;
using System.Collections.Generic;
using System.Data.SqlClient;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;

namespace WeltaRiaEditor
{
    /// <summary>
    /// The answers of a grille pattern's question, which the editor's GrillePatternToQuestions opens for the
    /// selected question (or a new one): the pattern counterpart of the editor's GrilleAppQToAs, over the
    /// tables WeltaRiaEditor's grille pattern question level names (GrillePatternAnswer, and
    /// GrillePatternQuestionToAnswer keyed by GPI and question). Save replaces the question's
    /// assigned answers on the brand's database. Written from its callers.
    /// </summary>
    public class GrillePatternQuestion : Form
    {
        private readonly Question oQuestion;
        /// <summary>
        /// The GPI and oQuestion.QuestionID together key every read and write here; Read and Save
        /// bind both as parameters.
        /// </summary>
        private readonly int iGPI;
        private readonly EditorAppObject m_AO;
        /// <summary>
        /// MultiExtended lets Shift and Ctrl select several answers for one move; DisplayMember
        /// shows each Answer by its DisplayName.
        /// </summary>
        private readonly ListBox lstAnswerList = new ListBox { SelectionMode = SelectionMode.MultiExtended, DisplayMember = "DisplayName" };
        private readonly ListBox lstAnswers = new ListBox { SelectionMode = SelectionMode.MultiExtended, DisplayMember = "DisplayName" };

        public GrillePatternQuestion(Question oQ, int gpi, EditorAppObject AO)
        {
            oQuestion = oQ;
            iGPI = gpi;
            m_AO = AO;
            if (m_AO != null && m_AO.AppIcon != null)
                Icon = m_AO.AppIcon;
            Text = "Grille Pattern Question Answers - " + oQ.DisplayName;
            ShowInTaskbar = false;
            ClientSize = new Size(540, 340);
            lstAnswerList.SetBounds(10, 10, 220, 290);
            lstAnswers.SetBounds(310, 10, 220, 290);
            Controls.AddRange(new Control[] { lstAnswerList, lstAnswers });
            AddButton(">", 240, 100, (s, e) => Move(lstAnswerList, lstAnswers));
            AddButton("<", 240, 140, (s, e) => Move(lstAnswers, lstAnswerList));
            AddButton("Save", 370, 310, (s, e) => SaveGrillePatternQuestionToAnswer());
            // Close only sets OK. Because it is also the CancelButton, Esc does the same, and
            // neither writes anything.
            CancelButton = AddButton("Close", 455, 310, (s, e) => DialogResult = DialogResult.OK);
            Initialize();
        }

        private Button AddButton(string text, int left, int top, EventHandler click)
        {
            var button = new Button { Text = text };
            // A one-character caption (the arrows) gets a 60-pixel button; longer captions get 75.
            button.SetBounds(left, top, text.Length == 1 ? 60 : 75, 23);
            button.Click += click;
            Controls.Add(button);
            return button;
        }

        private void Initialize()
        {
            var all = new List<Answer>();
            var assigned = new List<Answer>();
            using (SqlConnection conn = m_AO.GetOpenBrandPPConnection())
            {
                // Read binds @GPI and @QuestionID to every command, although this first query uses
                // neither.
                Read(conn, "select AnswerID, DisplayName from GrillePatternAnswer order by DisplayName", all);
                Read(conn, "select GrillePatternQuestionToAnswer.AnswerID, GrillePatternAnswer.DisplayName from GrillePatternQuestionToAnswer"
                    + " inner join GrillePatternAnswer on GrillePatternQuestionToAnswer.AnswerID = GrillePatternAnswer.AnswerID"
                    + " where GPI = @GPI and GrillePatternQuestionToAnswer.QuestionID = @QuestionID order by GrillePatternAnswer.DisplayName", assigned);
            }
            lstAnswers.Items.AddRange(assigned.ToArray());
            // Matching is by AnswerID because the two reads build separate Answer objects.
            // Example: all = {A, B, C} and assigned = {B} leave A and C on the left and B on the
            // right.
            lstAnswerList.Items.AddRange(all.Where(a => !assigned.Any(s => s.AnswerID == a.AnswerID)).ToArray());
        }

        private void Read(SqlConnection conn, string sql, List<Answer> answers)
        {
            using (SqlCommand cmd = new SqlCommand(sql, conn))
            {
                cmd.Parameters.AddWithValue("@GPI", iGPI);
                cmd.Parameters.AddWithValue("@QuestionID", oQuestion.QuestionID);
                // The reader closes at the end of each Read, so Initialize can run its second
                // query on the same connection.
                using (SqlDataReader rdr = cmd.ExecuteReader())
                    while (rdr.Read())
                        answers.Add(new Answer { AnswerID = rdr.GetGuid(0), DisplayName = rdr.GetString(1) });
            }
        }

        private static void Move(ListBox from, ListBox to)
        {
            // The selection is copied to a list first, because removing items changes
            // SelectedItems while it is being enumerated.
            foreach (object answer in from.SelectedItems.Cast<object>().ToList())
            {
                from.Items.Remove(answer);
                to.Items.Add(answer);
            }
        }

        /// <summary>Replaces the question's answers for this pattern with the assigned list.</summary>
        private void SaveGrillePatternQuestionToAnswer()
        {
            using (SqlConnection conn = m_AO.GetOpenBrandPPConnection())
            {
                // Clearing every link for this GPI and question first means the inserts leave
                // exactly the right list's answers. An empty right list leaves the question with
                // none.
                using (SqlCommand cmd = new SqlCommand("delete from GrillePatternQuestionToAnswer where GPI = @GPI and QuestionID = @QuestionID", conn))
                {
                    cmd.Parameters.AddWithValue("@GPI", iGPI);
                    cmd.Parameters.AddWithValue("@QuestionID", oQuestion.QuestionID);
                    cmd.ExecuteNonQuery();
                }
                foreach (Answer answer in lstAnswers.Items)
                {
                    // Each assigned answer gets its own insert command, with the same GPI and
                    // question.
                    using (SqlCommand cmd = new SqlCommand("insert into GrillePatternQuestionToAnswer (GPI, QuestionID, AnswerID) values (@GPI, @QuestionID, @AnswerID)", conn))
                    {
                        cmd.Parameters.AddWithValue("@GPI", iGPI);
                        cmd.Parameters.AddWithValue("@QuestionID", oQuestion.QuestionID);
                        cmd.Parameters.AddWithValue("@AnswerID", answer.AnswerID);
                        cmd.ExecuteNonQuery();
                    }
                }
            }
        }
    }
}
