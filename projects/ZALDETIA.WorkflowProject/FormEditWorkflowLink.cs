/*
 * Builds a small modal dialog in code that shows the parent and child task names and asks how the
 * link between them behaves and whether the child may follow on the same day. The three radio
 * buttons share one panel, so checking one clears the others. Each change re-runs ShowDescription,
 * which reads SelectedType and fills the description label. After ShowDialog returns, callers read
 * SelectedType and SameDayAllowed; OK and Cancel only set the DialogResult.
 */
using System;
using System.Windows.Forms;
using TormeVex;
using WorkflowProjectResource;

namespace ZALDETIA.WorkflowProject
{
    /// <summary>Asks how a new ad hoc link lets the child task follow the parent: its type, and whether on the same day.</summary>
    public class FormEditWorkflowLink : Form
    {
        /// <summary>
        /// Starts checked, so the first description shown matches the Always fallback in
        /// SelectedType.
        /// </summary>
        private readonly RadioButton m_rbAlways = new RadioButton { Text = Strings.AlwaysLink, Checked = true, AutoSize = true };
        private readonly RadioButton m_rbOnComplete = new RadioButton { Text = Strings.OnCompleteLink, AutoSize = true };
        private readonly RadioButton m_rbOnDismissed = new RadioButton { Text = Strings.OnDismissedLink, AutoSize = true };
        /// <summary>
        /// Height 0 leaves the height unlimited, so a long description wraps within 360 pixels
        /// instead of widening the dialog.
        /// </summary>
        private readonly Label m_lblDescription = new Label { AutoSize = true, MaximumSize = new System.Drawing.Size(360, 0) };
        private readonly CheckBox m_chkSameDay = new CheckBox { Text = "Same day allowed", AutoSize = true };

        public FormEditWorkflowLink(QuoteTask oParent, QuoteTask oChild)
        {
            Text = Strings.NewWorkflowLink;
            FormBorderStyle = FormBorderStyle.FixedDialog;
            MinimizeBox = MaximizeBox = false;
            StartPosition = FormStartPosition.CenterParent;
            AutoSize = true;
            // With GrowAndShrink the form fits the panel, so the length of the description decides
            // the dialog's height.
            AutoSizeMode = AutoSizeMode.GrowAndShrink;

            FlowLayoutPanel panel = new FlowLayoutPanel { FlowDirection = FlowDirection.TopDown, AutoSize = true, Padding = new Padding(10) };
            panel.Controls.Add(new Label { Text = oParent.Name + " -> " + oChild.Name, AutoSize = true });
            panel.Controls.AddRange(new Control[] { m_rbAlways, m_rbOnComplete, m_rbOnDismissed, m_lblDescription, m_chkSameDay });
            foreach (RadioButton rb in new[] { m_rbAlways, m_rbOnComplete, m_rbOnDismissed })
                rb.CheckedChanged += delegate { ShowDescription(); };
            // Needed because the initial Checked value was set before any handler was attached,
            // which would otherwise leave the label empty.
            ShowDescription();

            Button btnOK = new Button { Text = "OK", DialogResult = DialogResult.OK };
            Button btnCancel = new Button { Text = Strings.Cancel, DialogResult = DialogResult.Cancel };
            FlowLayoutPanel buttons = new FlowLayoutPanel { AutoSize = true };
            buttons.Controls.AddRange(new Control[] { btnOK, btnCancel });
            panel.Controls.Add(buttons);
            Controls.Add(panel);
            AcceptButton = btnOK;
            CancelButton = btnCancel;
        }

        public WorkflowLinkTypes SelectedType
        {
            get
            {
                // Only one button can be checked, so the order of these tests doesn't change the
                // result.
                if (m_rbOnComplete.Checked)
                    return WorkflowLinkTypes.OnComplete;
                if (m_rbOnDismissed.Checked)
                    return WorkflowLinkTypes.OnDismissed;
                return WorkflowLinkTypes.Always;
            }
        }

        public bool SameDayAllowed
        {
            get { return m_chkSameDay.Checked; }
        }

        private void ShowDescription()
        {
            switch (SelectedType)
            {
                case WorkflowLinkTypes.OnComplete:
                    m_lblDescription.Text = Strings.TheChildTaskWillOnlyFollowTheParentTaskWhenItIsCompleted;
                    break;
                case WorkflowLinkTypes.OnDismissed:
                    m_lblDescription.Text = Strings.TheChildTaskWillOnlyFollowTheParentTaskWhenItIsDismissed;
                    break;
                // Covers Always, the type returned when neither of the other buttons is checked.
                default:
                    m_lblDescription.Text = Strings.TheChildTaskWillAlwaysFollowTheParentTaskOnceItIsCompletedOrDismissed;
                    break;
            }
        }
    }
}
