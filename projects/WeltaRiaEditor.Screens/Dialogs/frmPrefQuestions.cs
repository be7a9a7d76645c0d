/*
 * Edits a working copy of a preference header's question list. The constructor copies
 * header.Questions into m_Questions, and Add and Remove change only that copy, so the header's own
 * list is unchanged unless the caller takes Questions after OK. RefreshQuestions rebuilds the list
 * box from m_Questions after each change. The copy is shallow: the clsPrefQuestion objects are the
 * header's own, and Answers edits each question's Answers list through frmPrefAnswers.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using ZALDETIA.ZalnoTix;

namespace WeltaRiaEditor
{
    /// <summary>
    /// The questions of a preference header (the editor's frmPreferences, Questions): the header's questions,
    /// added by name and type, removed, and their answers chosen in the editor's frmPrefAnswers over the
    /// catalog of the group's brand, else the main catalog (every answer of the catalog, as no question ID is handed). OK hands
    /// the edited list back as Questions.
    /// </summary>
    public class frmPrefQuestions : Form
    {
        private readonly EditorAppObject m_AO;
        private readonly bool m_bPreferences;
        private readonly int m_iBrandID;
        private readonly List<clsPrefQuestion> m_Questions;
        private readonly ListBox lstQuestions = new ListBox();
        private readonly TextBox txtName = new TextBox();
        private readonly ComboBox cboType = new ComboBox { DropDownStyle = ComboBoxStyle.DropDownList };
        private readonly Button butAdd = new Button { Text = "Add" };
        private readonly Button butRemove = new Button { Text = "Remove" };
        private readonly Button butAnswers = new Button { Text = "Answers" };
        private readonly Button butOK = new Button { Text = "OK" };
        private readonly Button butCancel = new Button { Text = "Cancel", DialogResult = DialogResult.Cancel };

        /// <summary>
        /// Returns the working list itself, with every add and remove made in the dialog.
        /// </summary>
        public List<clsPrefQuestion> Questions { get { return m_Questions; } }

        public frmPrefQuestions(bool preferences, EditorAppObject AO, clsPrefHeader header, int brandID)
        {
            m_AO = AO;
            m_bPreferences = preferences;
            m_iBrandID = brandID;
            // A new list of the same question objects, so adds and removes stay local while
            // changes to a question object itself are shared.
            m_Questions = new List<clsPrefQuestion>(header.Questions);
            Text = (preferences ? "Preferences" : "Global Changes") + " | " + header.Name + " | Questions";
            FormBorderStyle = FormBorderStyle.FixedDialog;
            MinimizeBox = MaximizeBox = false;
            lstQuestions.SetBounds(10, 10, 300, 250);
            Controls.Add(lstQuestions);
            // Only these four question types can be chosen for a new question, and the first is
            // preselected.
            foreach (WeltaRia.QuestionTypes type in new[] { WeltaRia.QuestionTypes.Numeric, WeltaRia.QuestionTypes.Text, WeltaRia.QuestionTypes.YesNo, WeltaRia.QuestionTypes.YN })
                cboType.Items.Add(type);
            cboType.SelectedIndex = 0;
            txtName.SetBounds(10, 268, 190, 20);
            cboType.SetBounds(205, 268, 105, 20);
            Controls.Add(txtName);
            Controls.Add(cboType);
            int y = 10;
            foreach (Button button in new[] { butAdd, butRemove, butAnswers })
            {
                button.SetBounds(320, y, 90, 23);
                Controls.Add(button);
                y += 29;
            }
            butAdd.Click += (s, e) =>
            {
                // A blank or all-space name is ignored without a message.
                if (txtName.Text.Trim().Length == 0)
                    return;
                // Names are not checked against existing ones, so the same name can be added
                // twice. The trimmed name is stored.
                m_Questions.Add(new clsPrefQuestion { Name = txtName.Text.Trim(), QuestionType = (WeltaRia.QuestionTypes)cboType.SelectedItem });
                txtName.Text = "";
                RefreshQuestions();
            };
            butRemove.Click += (s, e) =>
            {
                if (lstQuestions.SelectedItem == null)
                    return;
                // Remove takes the first entry in m_Questions equal to the selected object, then
                // the list box is rebuilt.
                m_Questions.Remove((clsPrefQuestion)lstQuestions.SelectedItem);
                RefreshQuestions();
            };
            butAnswers.Click += butAnswers_Click;
            lstQuestions.DoubleClick += butAnswers_Click;
            butOK.SetBounds(235, 300, 75, 23);
            butCancel.SetBounds(320, 300, 90, 23);
            // OK only closes; m_Questions already holds every edit.
            butOK.Click += (s, e) => DialogResult = DialogResult.OK;
            Controls.Add(butOK);
            Controls.Add(butCancel);
            CancelButton = butCancel;
            ClientSize = new System.Drawing.Size(420, 333);
            RefreshQuestions();
        }

        private void RefreshQuestions()
        {
            lstQuestions.Items.Clear();
            foreach (clsPrefQuestion question in m_Questions)
                lstQuestions.Items.Add(question);
        }

        /// <summary>
        /// Opens frmPrefAnswers on the selected question's own Answers list. A brand ID above 0
        /// takes that brand's connection string from Brands; 0 or below uses
        /// GetOpenMainPPConnection. The connection and dialog are both disposed once it closes.
        /// </summary>
        private void butAnswers_Click(object sender, EventArgs e)
        {
            clsPrefQuestion question = lstQuestions.SelectedItem as clsPrefQuestion;
            // With no question selected, neither the button nor a double-click opens anything.
            if (question == null)
                return;
            // The group's brand's catalog, else the main catalog.
            using (var connection = m_iBrandID > 0 ? new System.Data.SqlClient.SqlConnection(m_AO.Brands.Find(m_iBrandID).SqlConnectionString) : m_AO.GetOpenMainPPConnection())
            using (var answers = new frmPrefAnswers(question.Answers, connection, question.Name, question.QuestionType, m_bPreferences, m_AO.Config.UseProductGroupDates, Guid.Empty))
            {
                // The answers screen is modal over this dialog, so the question list can't change
                // while it is open.
                answers.ShowDialog(this);
            }
        }
    }
}
