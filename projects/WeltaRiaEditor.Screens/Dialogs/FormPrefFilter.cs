using System.Windows.Forms;

namespace WeltaRiaEditor
{
    /// <summary>
    /// The preference screen's filter settings (the editor's frmPreferences, Filter, where the configuration
    /// shows it): each answer of the group's headers, ticked when it is shown (the answer's Visible
    /// flag, which the preference XML keeps). OK writes the ticks back.
    /// </summary>
    public class FormPrefFilter : Form
    {
        private readonly CheckedListBox lstAnswers = new CheckedListBox { CheckOnClick = true };
        private readonly Button butOK = new Button { Text = "OK" };
        private readonly Button butCancel = new Button { Text = "Cancel", DialogResult = DialogResult.Cancel };

        public FormPrefFilter(clsPrefHeaderList headers)
        {
            Text = "Filter Settings";
            lstAnswers.SetBounds(10, 10, 400, 300);
            lstAnswers.Format += (s, e) =>
            {
                var (header, question, answer) = ((clsPrefHeader, clsPrefQuestion, clsPrefAnswer))e.ListItem;
                e.Value = header.Name + " / " + question.Name + " / " + answer.Name;
            };
            foreach (clsPrefHeader header in headers)
                foreach (clsPrefQuestion question in header.Questions)
                    foreach (clsPrefAnswer answer in question.Answers)
                        lstAnswers.Items.Add((header, question, answer), answer.Visible);
            Controls.Add(lstAnswers);
            butOK.SetBounds(250, 320, 75, 23);
            butCancel.SetBounds(335, 320, 75, 23);
            butOK.Click += (s, e) =>
            {
                for (int i = 0; i < lstAnswers.Items.Count; i++)
                    (((clsPrefHeader, clsPrefQuestion, clsPrefAnswer))lstAnswers.Items[i]).Item3.Visible = lstAnswers.GetItemChecked(i);
                DialogResult = DialogResult.OK;
            };
            Controls.Add(butOK);
            Controls.Add(butCancel);
            CancelButton = butCancel;
            ClientSize = new System.Drawing.Size(420, 353);
        }
    }
}
