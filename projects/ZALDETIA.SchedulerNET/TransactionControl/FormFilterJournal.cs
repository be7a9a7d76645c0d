/*
 * Edits a journal filter on a copy of the preferences made in the constructor, so Cancel hands
 * back values equal to those passed in. OK's Click runs Apply, which writes the range, dates and
 * five texts into the copy before the dialog closes. The caller reads NewJournalPreferences once
 * ShowDialog returns. The range is kept as the RANGES index, and dates survive only for "From -
 * To".
 */
using System;
using System.Drawing;
using System.Windows.Forms;

namespace ZALDETIA.TransactionControl
{
    /// <summary>
    /// The journal's filter dialog: the date range and the texts to match (a * matches anything), on
    /// a copy of the journal's preferences; OK hands the copy back as NewJournalPreferences.
    /// </summary>
    public class FormFilterJournal : Form
    {
        /// <summary>
        /// Apply stores the index as Range, so the order matters; index 3 is the only one that
        /// keeps dates.
        /// </summary>
        private static readonly string[] RANGES = { "All", "Last 1 month", "Last 2 months", "From - To" };
        private readonly ComboBox cboRange = new ComboBox { DropDownStyle = ComboBoxStyle.DropDownList };
        private readonly DateTimePicker dtFrom = new DateTimePicker();
        private readonly DateTimePicker dtTo = new DateTimePicker();
        /// <summary>
        /// Holds document number, reason, sub-location, user and lot number in that order; Apply
        /// reads them by index.
        /// </summary>
        private readonly TextBox[] m_aTexts = new TextBox[5];

        public JournalPreferences NewJournalPreferences { get; private set; }

        public FormFilterJournal(JournalPreferences Preferences)
        {
            // LocationFilter has no control here, so it passes through unchanged.
            NewJournalPreferences = new JournalPreferences
            {
                Range = Preferences.Range, FromDate = Preferences.FromDate, ToDate = Preferences.ToDate, LocationFilter = Preferences.LocationFilter,
                DocumentNumber = Preferences.DocumentNumber, Reason = Preferences.Reason, SubLocation = Preferences.SubLocation,
                UserName = Preferences.UserName, LotNumber = Preferences.LotNumber
            };
            // The document types are carried over as they are; this dialog does not edit them.
            NewJournalPreferences.DocTypes.AddRange(Preferences.DocTypes);

            Text = "Filter Journal";
            FormBorderStyle = FormBorderStyle.FixedDialog;
            ClientSize = new Size(360, 250);
            cboRange.Items.AddRange(RANGES);
            // A stored Range outside 1 to 3, such as 7 or -1, shows as "All".
            cboRange.SelectedIndex = Preferences.Range >= 1 && Preferences.Range <= 3 ? Preferences.Range : 0;
            // A null date shows as today.
            dtFrom.Value = Preferences.FromDate ?? DateTime.Today;
            dtTo.Value = Preferences.ToDate ?? DateTime.Today;
            AddRow(0, "Date range", cboRange);
            AddRow(1, "From", dtFrom);
            AddRow(2, "To", dtTo);
            string[] labels = { "Document number", "Reason", "Sub-location", "User", "Lot number" };
            string[] values = { Preferences.DocumentNumber, Preferences.Reason, Preferences.SubLocation, Preferences.UserName, Preferences.LotNumber };
            for (int i = 0; i < labels.Length; i++)
                AddRow(3 + i, labels[i], m_aTexts[i] = new TextBox { Text = values[i] });

            Button btnOK = new Button { Text = "OK", DialogResult = DialogResult.OK, Location = new Point(190, 220) };
            Button btnCancel = new Button { Text = "Cancel", DialogResult = DialogResult.Cancel, Location = new Point(275, 220) };
            // Runs before the dialog closes, also when Enter triggers OK as AcceptButton; Cancel
            // leaves the copy untouched.
            btnOK.Click += delegate { Apply(); };
            Controls.Add(btnOK);
            Controls.Add(btnCancel);
            AcceptButton = btnOK;
            CancelButton = btnCancel;
        }

        /// <summary>
        /// Rows are 25 pixels apart with the label 3 lower than its input; row 3 puts the label at
        /// y 88 and the input at 85.
        /// </summary>
        private void AddRow(int Row, string Label, Control Input)
        {
            Controls.Add(new Label { Text = Label, Location = new Point(10, 13 + Row * 25), AutoSize = true });
            Input.Location = new Point(130, 10 + Row * 25);
            Input.Width = 220;
            Controls.Add(Input);
        }

        private void Apply()
        {
            NewJournalPreferences.Range = cboRange.SelectedIndex;
            // Any other range clears both dates; "Last 1 month" (index 1) gives null From and To.
            NewJournalPreferences.FromDate = cboRange.SelectedIndex == 3 ? dtFrom.Value.Date : (DateTime?)null;
            NewJournalPreferences.ToDate = cboRange.SelectedIndex == 3 ? dtTo.Value.Date : (DateTime?)null;
            // Texts are stored as typed, untrimmed; an empty box gives an empty string.
            NewJournalPreferences.DocumentNumber = m_aTexts[0].Text;
            NewJournalPreferences.Reason = m_aTexts[1].Text;
            NewJournalPreferences.SubLocation = m_aTexts[2].Text;
            NewJournalPreferences.UserName = m_aTexts[3].Text;
            NewJournalPreferences.LotNumber = m_aTexts[4].Text;
        }
    }
}
