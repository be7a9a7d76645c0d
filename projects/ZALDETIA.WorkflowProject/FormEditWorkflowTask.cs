using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;
using TormeVex;
using WorkflowProjectResource;

namespace ZALDETIA.WorkflowProject
{
    /// <summary>
    /// Edits a task of a quote's workflow: its group, start, length and notes. An ad hoc task is
    /// changed in place (OK). A workflow task's group and notes are changed in place; a new start
    /// or length becomes TaskChanges, a move of the task to apply as notifications (Yes), and
    /// Preview shows what that move would trigger. Read-only shows the task only.
    /// </summary>
    public class FormEditWorkflowTask : Form
    {
        private readonly QuoteTask m_oTask;
        private readonly QuoteWFInfo m_oQuote;
        private readonly bool m_bIsAdHoc;
        private readonly List<DateTime> m_alUnavailableDates;
        private readonly ComboBox m_cmbGroup = new ComboBox { DropDownStyle = ComboBoxStyle.DropDownList, DisplayMember = "Name", Width = 240 };
        private readonly DateTimePicker m_dtpStart = new DateTimePicker { Format = DateTimePickerFormat.Short };
        private readonly NumericUpDown m_numLength = new NumericUpDown { Minimum = 1, Maximum = 999 };
        private readonly TextBox m_txtNotes = new TextBox { Multiline = true, Width = 320, Height = 80 };

        public FormEditWorkflowTask(QuoteTask oTask, QuoteWFInfo oQuote, WorkflowGroupList alGroups, bool isAdHoc, bool readOnly,
            List<DateTime> alUnavailableDates, string sLineItemNumber = null)
        {
            m_oTask = oTask;
            m_oQuote = oQuote;
            m_bIsAdHoc = isAdHoc;
            m_alUnavailableDates = alUnavailableDates ?? new List<DateTime>();
            Text = readOnly ? Strings.ViewTaskInfo : Strings.EditTask;
            StartPosition = FormStartPosition.CenterParent;
            AutoSize = true;
            AutoSizeMode = AutoSizeMode.GrowAndShrink;

            foreach (WorkflowGroup oGroup in alGroups)
            {
                m_cmbGroup.Items.Add(oGroup);
                if (oGroup.GroupID == oTask.GroupID)
                    m_cmbGroup.SelectedItem = oGroup;
            }
            m_dtpStart.Value = oTask.StartDate == DateTime.MinValue ? oQuote.StartDate : oTask.StartDate;
            m_numLength.Value = Math.Max(1, oTask.Length);
            m_txtNotes.Text = oTask.Notes;

            FlowLayoutPanel panel = new FlowLayoutPanel { FlowDirection = FlowDirection.TopDown, AutoSize = true, Padding = new Padding(10) };
            panel.Controls.Add(new Label { Text = (isAdHoc ? Strings.AdHocTask + ": " : "") + oTask.Name, AutoSize = true });
            if (!string.IsNullOrEmpty(sLineItemNumber))
                panel.Controls.Add(new Label { Text = sLineItemNumber, AutoSize = true });
            panel.Controls.AddRange(new Control[] { m_cmbGroup, m_dtpStart, new Label { Text = Strings.Days, AutoSize = true }, m_numLength, m_txtNotes });

            FlowLayoutPanel buttons = new FlowLayoutPanel { AutoSize = true };
            Button btnCancel = new Button { Text = readOnly ? Strings.Close : Strings.Cancel, DialogResult = DialogResult.Cancel };
            if (!readOnly)
            {
                Button btnOK = new Button { Text = "OK" };
                btnOK.Click += delegate { Save(); };
                buttons.Controls.Add(btnOK);
                AcceptButton = btnOK;
                if (!isAdHoc)
                {
                    Button btnPreview = new Button { Text = Strings.Preview };
                    btnPreview.Click += delegate { Preview(); };
                    buttons.Controls.Add(btnPreview);
                }
            }
            foreach (Control control in new Control[] { m_cmbGroup, m_dtpStart, m_numLength, m_txtNotes })
                control.Enabled = !readOnly;
            buttons.Controls.Add(btnCancel);
            panel.Controls.Add(buttons);
            Controls.Add(panel);
            CancelButton = btnCancel;
        }

        /// <summary>Raised by Preview with the move the edit makes, to show what it triggers.</summary>
        public event WorkflowNotificationsEventHandler PreviewTaskChange;

        /// <summary>The move of the task the edit makes, when the dialog closes with Yes.</summary>
        public NotificationList TaskChanges { get; private set; } = new NotificationList();

        private NotificationList Move(DateTime start)
        {
            return new NotificationList { new Notification(m_oQuote.QuoteID, m_oQuote.QuoteNumber, m_oTask, m_oTask.Name, NotificationActions.Move, m_oTask.StartDate, start) };
        }

        /// <summary>The length is set on the task only while the preview is shown.</summary>
        private void Preview()
        {
            if (PreviewTaskChange == null)
                return;
            int length = m_oTask.Length;
            m_oTask.Length = (int)m_numLength.Value;
            PreviewTaskChange(m_oQuote, Move(m_dtpStart.Value.Date));
            m_oTask.Length = length;
        }

        private void Save()
        {
            DateTime start = m_dtpStart.Value.Date;
            int length = (int)m_numLength.Value, unavailableDays = 0;
            Func<DateTime, bool> unavailable = day => m_alUnavailableDates.Exists(date => date.Date == day);
            // Any of the task's days, not only its first, may fall on an unavailable date.
            if (Enumerable.Range(0, length).Any(day => unavailable(start.AddDays(day))) &&
                ZALDETIABox.Show(Strings.WouldYouLikeToAdjustThisTaskAroundTheUnavailableDates, Strings.TheDatesSelectedForThisTaskFallOnUnavialableDates, MessageBoxButtons.YesNo) == DialogResult.Yes)
            {
                while (unavailable(start))
                    start = start.AddDays(1);
                // Its working days go on past each unavailable day among them, as the workflow counts them.
                for (int worked = 0; worked < length; )
                {
                    if (unavailable(start.AddDays(worked + unavailableDays)))
                        unavailableDays++;
                    else
                        worked++;
                }
            }
            WorkflowGroup oGroup = m_cmbGroup.SelectedItem as WorkflowGroup;
            if (oGroup != null)
                m_oTask.GroupID = oGroup.GroupID;
            m_oTask.Notes = m_txtNotes.Text;
            if (m_bIsAdHoc)
            {
                m_oTask.StartDate = start;
                m_oTask.StartDay = (start - m_oQuote.StartDate.Date).Days;
                m_oTask.Length = length;
                m_oTask.UnavailableDays = unavailableDays;
                DialogResult = DialogResult.OK;
            }
            else if (start != m_oTask.StartDate.Date || length != m_oTask.Length)
            {
                m_oTask.Length = length;
                TaskChanges = Move(start);
                DialogResult = DialogResult.Yes;
            }
            else
                DialogResult = DialogResult.OK;
        }
    }
}
